' Holds the editable settings of one table button (size, two colors, round shape, table number,
' fore color and font) as properties that a property grid groups by category. The constructor
' stores width, height and table number twice: once in the live fields and once in the Original*
' fields. The Breite, Hoehe and Tischnummer setters fall back to those Original* values whenever
' they reject input, mostly after showing a frmMessagebox dialog. Two constructor flags decide
' whether the size setters validate input and whether Rund can change. The table number check also
' reads frmTischplan.Tischplan.Kultur_Schweiz and the AlleTischnummern list.
Imports System
Imports Microsoft.VisualBasic
Imports System.Drawing
Imports System.ComponentModel

''' <summary>
''' Makes Tischnummer the property a property grid selects first when it shows an instance.
''' </summary>
<DefaultPropertyAttribute("Tischnummer")> _
Public Class clsPropertyButton
    'privater Datenbereich der Klassenmerkmale
    Protected bWidth As String
    ''' <summary>
    ''' Width and height are held as trimmed strings, so the setters can check the typed text's
    ''' characters and length before storing it.
    ''' </summary>
    Protected bHeight As String
    Protected bColor1, bColor2 As Color
    ''' <summary>
    ''' Current table number as text; a number with a separator that passes the setter ends with
    ''' exactly two decimal places, e.g. 12.50.
    ''' </summary>
    Protected bTischnummer As String
    Protected bRund As Boolean
    Protected bTag As String
    Protected bTischButton As Integer
    Protected bOriginalForm As Integer
    ''' <summary>
    ''' Existing table numbers that the Tischnummer setter checks for duplicates; the setter never
    ''' compares the last element.
    ''' </summary>
    Protected AlleTischnummern() As String
    ''' <summary>
    ''' These start equal to the constructor values, and every rejected entry in Breite, Hoehe or
    ''' Tischnummer restores the matching one.
    ''' </summary>
    Protected bOriginalTischnummer As String
    Protected bOriginalTischbreite As String
    Protected bOriginalTischhoehe As String
    ''' <summary>
    ''' Default Arial 8 font; the constructor always replaces it with the requested face and size.
    ''' </summary>
    Protected windowFont As Font = New Font("Arial", 8.0!, FontStyle.Regular)
    Protected fore_Color As Color
    ''' <summary>
    ''' While False, the Tischnummer setter refuses any number with a decimal separator; no member
    ''' here assigns it.
    ''' </summary>
    Dim MitKomma As Boolean = False
    ''' <summary>
    ''' When True, Breite and Hoehe validate their input; when False they store any text unchecked.
    ''' </summary>
    Dim Groesse_nichtveraendern As Boolean = False
    ''' <summary>
    ''' When True, the Rund setter ignores new values.
    ''' </summary>
    Dim Form_nichtveraendern As Boolean = False

    Protected PTag As String
    Protected PTischButton As Integer
    Protected POriginalForm As Integer


    'Konstruktor der Klasse
    Public Sub New(ByVal pWidth As Integer, _
                    ByVal pHeight As Integer, _
                    ByVal pColor1 As Integer, _
                    ByVal pColor2 As Integer, _
                    ByVal pTischnr As String, _
                    ByVal pRund As Boolean, _
                    ByVal opTag As String, _
                    ByVal opTischButton As Integer, _
                    ByVal opOriginalForm As Integer, _
                    ByVal opAlleTischNummern() As String, _
                    ByVal fColor As Integer, _
                                        ByVal fSchriftart As String, _
                    ByVal fSchriftgroesse As Single, _
                    Optional ByVal KeineGroessenaend As Boolean = False, _
                    Optional ByVal keineFormaend As Boolean = False)

        ' The flags are stored first; with their default of False, sizes are left unchecked and
        ' the shape stays changeable.
        Groesse_nichtveraendern = KeineGroessenaend
        Form_nichtveraendern = keineFormaend
        'Re-Initialisierung der Merkmale
        bWidth = LTrim(RTrim(CType(pWidth, String)))
        ' The integer width and height become trimmed strings; the same text is stored again as
        ' the original values below.
        bHeight = LTrim(RTrim(CType(pHeight, String)))
        ' Colors arrive as packed ARGB integers, which Color.FromArgb with one argument unpacks
        ' into alpha, red, green and blue.
        bColor1 = Color.FromArgb(CType(pColor1, Integer))
        bColor2 = Color.FromArgb(CType(pColor2, Integer))
        ' Goes through the ForeColor property, whose setter only stores the value.
        ForeColor = Color.FromArgb(CType(fColor, Integer))
        bTischnummer = pTischnr
        bRund = pRund
        bTag = opTag
        bTischButton = opTischButton
        bOriginalForm = opOriginalForm
        ' The original number, width and height begin equal to the live values, giving the setters
        ' a fallback for rejected input.
        bOriginalTischnummer = pTischnr
        bOriginalTischbreite = LTrim(RTrim(CType(pWidth, String)))
        bOriginalTischhoehe = LTrim(RTrim(CType(pHeight, String)))
        windowFont = New Font("" & fSchriftart & "", fSchriftgroesse, FontStyle.Regular)
        ' The array reference is stored, not copied, so the duplicate check sees later changes the
        ' caller makes to that array.
        AlleTischnummern = opAlleTischNummern
    End Sub

    'Get- und Set-Funktionen der Klassenmerkmale
    <CategoryAttribute("04 Groesse"), _
    DefaultValue("unknown"), _
    Description("Breite des Buttons")> Public Property Breite() As String
        Get
            Return bWidth
        End Get

        Set(ByVal Value As String)
            ' Validation runs only when Groesse_nichtveraendern is True; otherwise the Else branch
            ' stores any text as the width.
            If Groesse_nichtveraendern Then
                Dim zoom As Integer

                ' Non-numeric text shows an input error and restores the original width.
                If IsNumeric(Value) Then
                    ' Any comma or dot is refused, so only whole numbers pass; '80,5' is rejected
                    ' with a message.
                    If Value.ToString.IndexOf(",") <> -1 Or Value.ToString.IndexOf(".") <> -1 Then
                        Dim msgBZahlgKomma As New frmMessagebox("Bitte nur ganzzahlige Nummern eingeben!", "Tischplan", 4, 1)
                        msgBZahlgKomma.ShowDialog()
                        msgBZahlgKomma.Dispose()
                        bWidth = OriginalTischbreite
                        Exit Property
                    End If

                    ' More than three characters is refused, e.g. '1000'; a leading sign counts as
                    ' a character.
                    If Value.ToString.Length > 3 Then
                        Dim msgBundefinierteBreite As New frmMessagebox("Maximal 3-stellige Zahlen erlaubt!", "Tischplan", 4, 1)
                        msgBundefinierteBreite.ShowDialog()
                        msgBundefinierteBreite.Dispose()
                        bWidth = OriginalTischbreite
                        Exit Property
                    End If

                    zoom = CType(Value, Integer)
                    ' The width divided by clsFaktor.FaktorX and rounded to Integer must lie from
                    ' 25 to 150. Outside that range the original width comes back without any
                    ' message; with a factor of 1, '150' is kept and '151' is reset.
                    If CType(zoom / clsFaktor.FaktorX, Integer) > 150 Or CType(zoom / clsFaktor.FaktorX, Integer) < 25 Then
                        bWidth = OriginalTischbreite
                        Exit Property
                    End If

                    bWidth = Value
                Else
                    Dim msgBTextEing As New frmMessagebox("Es ist ein Eingabefehler aufgetreten - bitte überprüfen sie den entsprechenden Wert!", "Tischplan", 4, 1)
                    msgBTextEing.ShowDialog()
                    msgBTextEing.Dispose()
                    bWidth = OriginalTischbreite
                    Exit Property
                End If
            Else
                ' Without the flag any string, even a non-numeric one, becomes the width.
                bWidth = Value
            End If
        End Set
    End Property

    <CategoryAttribute("04 Groesse"), _
    DefaultValue("unknown"), _
    Description("Höhe des Buttons")> Public Property Hoehe() As String
        Get
            Return bHeight
        End Get
        Set(ByVal Value As String)
            ' Same steps as Breite, but the height is scaled by clsFaktor.FaktorY and its range is
            ' narrower.
            If Groesse_nichtveraendern Then
                Dim zoom As Integer

                If IsNumeric(Value) Then
                    If Value.ToString.IndexOf(",") <> -1 Or Value.ToString.IndexOf(".") <> -1 Then
                        Dim msgHZahlgKomma As New frmMessagebox("Bitte nur ganzzahlige Nummern eingeben!", "Tischplan", 4, 1)
                        msgHZahlgKomma.ShowDialog()
                        msgHZahlgKomma.Dispose()
                        bHeight = OriginalTischhoehe
                        Exit Property
                    End If

                    If Value.ToString.Length > 3 Then
                        Dim msgHundefinierteBreite As New frmMessagebox("Maximal 3-stellige Zahlen erlaubt!", "Tischplan", 4, 1)
                        msgHundefinierteBreite.ShowDialog()
                        msgHundefinierteBreite.Dispose()
                        bHeight = OriginalTischhoehe
                        Exit Property
                    End If
                    zoom = CType(Value, Integer)
                    ' The scaled height must lie from 25 to 75; with a factor of 1, '76' silently
                    ' restores the original height.
                    If CType(zoom / clsFaktor.FaktorY, Integer) > 75 Or CType(zoom / clsFaktor.FaktorY, Integer) < 25 Then
                        bHeight = OriginalTischhoehe
                        Exit Property
                    End If
                    bHeight = Value
                Else
                    Dim msgHTextEing As New frmMessagebox("Es ist ein Eingabefehler aufgetreten - bitte überprüfen sie den entsprechenden Wert!", "Tischplan", 4, 1)
                    msgHTextEing.ShowDialog()
                    msgHTextEing.Dispose()
                    bHeight = OriginalTischhoehe
                    Exit Property
                End If
            Else
                bHeight = Value
            End If
        End Set
    End Property

    <CategoryAttribute("02 Aussehen"), _
    DefaultValue("unknown"), _
        Description("1.Farbe des Buttons")> Public Property Color1() As Color
        Get
            Return bColor1
        End Get

        Set(ByVal Value As Color)
            bColor1 = Value
        End Set
    End Property
    <CategoryAttribute("02 Aussehen"), _
    DefaultValue("unknown"), _
        Description("2.Farbe des Buttons")> Public Property Color2() As Color
        Get
            Return bColor2
        End Get

        Set(ByVal Value As Color)
            bColor2 = Value
        End Set
    End Property

    <CategoryAttribute("02 Aussehen"), _
        DefaultValue("unknown"), _
        Description("Form des Buttons")> Public Property Rund() As Boolean
        Get
            Return bRund
        End Get

        Set(ByVal Value As Boolean)
            ' With Form_nichtveraendern set, the assignment is dropped without notice, so the
            ' shape stays as constructed.
            If Not Form_nichtveraendern Then
                bRund = Value
            End If
        End Set
    End Property

    <CategoryAttribute("01 Tischnummer"), _
    DefaultValue("unknown"), _
        Description("Tischnummer des Buttons")> Public Property Tischnummer() As String
        Get
            Return bTischnummer
        End Get

        Set(ByVal Value As String)
            Dim i As Integer
            Dim index As Integer
            Dim tisch As String
            Dim NachkommaStellen As Integer
            ' laenge fixes the loop bound at the untrimmed length, which is enough passes to strip
            ' every leading zero.
            Dim laenge As Integer = Value.Length


            ' Removes leading zeros one at a time: '007' becomes '7', and '000' becomes an empty
            ' string, which IsNumeric later refuses.
            For i = 1 To laenge
                If Value.StartsWith("0") Then
                    Value = Value.Remove(0, 1)
                Else
                    Exit For
                End If
            Next i
            ' The limit applies after zero stripping, so '00012345678' is refused as the
            ' 8-character '12345678'.
            If Value.Length > 7 Then
                Dim msgLangeTischnummer As New frmMessagebox("Bitte maximal 7-stellige Tischnummern eingeben!", "Tischplan", 4, 1)
                msgLangeTischnummer.ShowDialog()
                msgLangeTischnummer.Dispose()
                bTischnummer = OriginalTischnummer
            Else
                ' Under Swiss culture a comma becomes a dot, so both separators are accepted and
                ' stored as a dot.
                If frmTischplan.Tischplan.Kultur_Schweiz Then
                    Value = Value.Replace(",", ".")
                End If

                If IsNumeric(Value) Then
                    If frmTischplan.Tischplan.Kultur_Schweiz Then
                        ' Both sides are strings, so this is a text comparison against '1': text
                        ' whose first character sorts before '1', such as '.5' or '-3', is
                        ' refused.
                        If Value < CStr(1) Then
                            Dim msgTischnr_kleiner As New frmMessagebox("Tischnummer darf nicht kleiner als 1 sein!", "Tischplan", 4, 1)
                            msgTischnr_kleiner.ShowDialog()
                            msgTischnr_kleiner.Dispose()
                            bTischnummer = OriginalTischnummer
                            Exit Property
                        End If
                        ' A number without a dot is whole and stored as is; the duplicate check
                        ' below still runs.
                        If Value.IndexOf(".", 0) = -1 Then
                            bTischnummer = Value
                        Else
                            ' While MitKomma is False, every dotted number is refused here, so the
                            ' decimal steps below run only when it is True.
                            If Not MitKomma Then
                                Dim msgNurGanzeNummer3 As New frmMessagebox("Bitte nur ganzzahlige Tischnummern eingeben!", "Tischplan", 4, 1)
                                msgNurGanzeNummer3.ShowDialog()
                                msgNurGanzeNummer3.Dispose()
                                bTischnummer = OriginalTischnummer
                                Exit Property
                            End If

                            ' Only one dot is allowed; with two or more, the first and last index
                            ' differ.
                            If Value.IndexOf(".", 0) = Value.LastIndexOf(".") Then
                                bTischnummer = Value
                            Else
                                MsgBox("Es ist ein Eingabefehler aufgetreten - bitte überprüfen sie den entsprechenden Wert!", vbInformation)
                                bTischnummer = OriginalTischnummer
                                Exit Property
                            End If

                            ' Length minus the dot position counts the dot plus the digits after
                            ' it. '12.345' gives 6 - 2 = 4, which is over 3, so it is refused;
                            ' '12.5' gives 2 and is padded to '12.50'.
                            NachkommaStellen = bTischnummer.Length
                            If NachkommaStellen - bTischnummer.IndexOf(".", 0) > 3 Then
                                Dim msgTischnr_Nachkommastellen As New frmMessagebox("Tischnummer darf maximal 2 Nachkommastellen haben!", "Tischplan", 4, 1)
                                msgTischnr_Nachkommastellen.ShowDialog()
                                msgTischnr_Nachkommastellen.Dispose()
                                bTischnummer = OriginalTischnummer
                                Exit Property
                            End If

                            If NachkommaStellen - bTischnummer.IndexOf(".", 0) = 2 Then
                                bTischnummer = bTischnummer & "0"
                            End If
                        End If
                    Else
                        ' Other cultures turn dots into commas and repeat the same checks with a
                        ' comma, so '3.5' becomes '3,5', and '3,50' if decimals are allowed.
                        Value = Value.Replace(".", ",")
                        If Value < CStr(1) Then
                            Dim msgTischnr_kleiner As New frmMessagebox("Tischnummer darf nicht kleiner als 1 sein!", "Tischplan", 4, 1)
                            msgTischnr_kleiner.ShowDialog()
                            msgTischnr_kleiner.Dispose()
                            bTischnummer = OriginalTischnummer
                            Exit Property
                        End If
                        If Value.IndexOf(",", 0) = -1 Then
                            bTischnummer = Value
                        Else
                            If Not MitKomma Then
                                Dim msgNurGanzeNummer4 As New frmMessagebox("Bitte nur ganzzahlige Tischnummern eingeben!", "Tischplan", 4, 1)
                                msgNurGanzeNummer4.ShowDialog()
                                msgNurGanzeNummer4.Dispose()
                                bTischnummer = OriginalTischnummer
                                Exit Property
                            End If
                            If Value.IndexOf(",", 0) = Value.LastIndexOf(",") Then
                                bTischnummer = Value
                            Else
                                MsgBox("Es ist ein Eingabefehler aufgetreten - bitte überprüfen sie den entsprechenden Wert!", vbInformation)
                                bTischnummer = OriginalTischnummer
                                Exit Property
                            End If

                            NachkommaStellen = bTischnummer.Length
                            If NachkommaStellen - bTischnummer.IndexOf(",", 0) > 3 Then
                                Dim msgTischnr_Nachkommastellen As New frmMessagebox("Tischnummer darf maximal 2 Nachkommastellen haben!", "Tischplan", 4, 1)
                                msgTischnr_Nachkommastellen.ShowDialog()
                                msgTischnr_Nachkommastellen.Dispose()
                                bTischnummer = OriginalTischnummer
                                Exit Property
                            End If

                            If NachkommaStellen - bTischnummer.IndexOf(",", 0) = 2 Then
                                bTischnummer = bTischnummer & "0"
                            End If
                        End If
                    End If
                    ' Überprüfen ob die Tischnummer schon existiert
                    If IsNothing(AlleTischnummern) Then
                        ' Without a list of existing numbers, the checked value is kept with no
                        ' duplicate check.
                        Exit Property
                    End If
                    ' Compares entries 0 to Length - 2, leaving out the last entry. A match equal
                    ' to the original number is accepted, so a button may keep its own number; any
                    ' other match shows a duplicate message and restores the original.
                    For index = 0 To AlleTischnummern.Length - 2
                        tisch = AlleTischnummern(index)
                        If tisch = bTischnummer Then
                            If bTischnummer = OriginalTischnummer Then
                            Else
                                Dim msgTischnrexist As New frmMessagebox("Diese Tischnummer existiert bereits!", "Tischplan", 4, 1)
                                msgTischnrexist.ShowDialog()
                                msgTischnrexist.Dispose()
                                bTischnummer = OriginalTischnummer
                            End If
                        End If
                    Next
                Else
                    ' IsNumeric failed, e.g. for 'A12' or an empty string left by zero stripping,
                    ' so the original number is restored.
                    Dim msgTextEing1 As New frmMessagebox("Es ist ein Eingabefehler aufgetreten - bitte überprüfen sie den entsprechenden Wert!", "Tischplan", 4, 1)
                    msgTextEing1.ShowDialog()
                    msgTextEing1.Dispose()
                    bTischnummer = OriginalTischnummer
                    Exit Property
                End If
            End If

        End Set
    End Property

    ''' <summary>
    ''' Browsable(False) hides this and the next plain properties from the property grid, so only
    ''' code can change them.
    ''' </summary>
    <Browsable(False)> Public Property Tag() As String
        Get
            Return bTag
        End Get

        Set(ByVal Value As String)
            bTag = Value
        End Set
    End Property

    <Browsable(False)> Public Property TischButton() As Integer
        Get
            Return bTischButton
        End Get

        Set(ByVal Value As Integer)
            bTischButton = Value
        End Set
    End Property
    <Browsable(False)> Public Property OriginalForm() As Integer
        Get
            Return bOriginalForm
        End Get

        Set(ByVal Value As Integer)
            bOriginalForm = Value
        End Set
    End Property
    ''' <summary>
    ''' Changing an Original* value moves the point that a later rejected entry falls back to.
    ''' </summary>
    <Browsable(False)> Public Property OriginalTischnummer() As String
        Get
            Return bOriginalTischnummer
        End Get

        Set(ByVal Value As String)
            bOriginalTischnummer = Value
        End Set
    End Property

    <Browsable(False)> Public Property OriginalTischbreite() As String
        Get
            Return bOriginalTischbreite
        End Get

        Set(ByVal Value As String)
            bOriginalTischbreite = Value
        End Set
    End Property

    <Browsable(False)> Public Property OriginalTischhoehe() As String
        Get
            Return bOriginalTischhoehe
        End Get

        Set(ByVal Value As String)
            bOriginalTischhoehe = Value
        End Set
    End Property
    ''' <summary>
    ''' Stores any color unchecked; the constructor sets it from an ARGB integer.
    ''' </summary>
    <CategoryAttribute("03 Einstellungen"), _
    DefaultValue("unknown"), _
        Description("ForeColor des Buttons")> Public Overloads Property ForeColor() As Color
        Get
            Return fore_Color
        End Get
        Set(ByVal Value As Color)
            fore_Color = Value
        End Set
    End Property

    ''' <summary>
    ''' Setting a new font just replaces the reference held in windowFont.
    ''' </summary>
    <Description("Schriftart"), _
        CategoryAttribute("03 Einstellungen"), _
        DefaultValue("unknown")> Public Overloads Property Schriftart() As Font
        Get
            Return windowFont
        End Get
        Set(ByVal Value As Font)
            windowFont = Value
        End Set
    End Property

End Class
