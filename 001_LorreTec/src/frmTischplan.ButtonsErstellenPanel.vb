Imports Microsoft.VisualBasic
Imports System.Math
Imports System.Collections.Generic
Partial Public Class frmTischplan
    Inherits Form

    'Die Buttons werden aus der Buttondatei erzeugt
    'TichFaben ist gleich TischFarbe2 = wird ignoriert => alle Buttons haben die Tischfarbe!
    'Dabei wird kontrolliert, ob schon ein Blink Programm für die Tische existiert. Dann werden die Tische
    'auf Farbe und vernachlässigt getestet.
    Private Sub CreateButtons(ByVal pnl As Panel)

        Dim zaehler As Integer = 0
        Dim Tischnr As String
        Dim myButton As Button
        Dim DoppelMehrfachButtonbreite As Integer
        Dim DoppelMehrfachButtonHoehe As Integer
        Dim DoppelMehrfachButtonDX As Integer
        Dim DoppelMehrfachButtonDY As Integer


        Dim Buttontext As Boolean
        Dim belegteTische As String
        ' blink is declared once and not reset per row. It is only read when Namesbelegung is
        ' True, and that is set in the same step that assigns blink, so an old value is never
        ' shown.
        Dim blink As Boolean = False
        Dim blinkstopp As Boolean = False
        Dim MaxValue As Double = 0
        Dim MinValue As Double = 0
        Dim values As Double = 0
        Dim strBelegung As String
        Dim nVertaeter As Long

        Dim AnzahlButtons As Integer
        Dim wert As Single

        Dim Namebelegung As String
        Dim Namesbelegung As Boolean = False
        Dim Rotierte_Sitzgruppe As Boolean

        'Aufzeichnen, ob der Button konkaver ist
        'Bedeutung: Die Zimmernummer wird dann auf rot gestellt und in der 2ten Zeile wird der Gast abgedruckt.
        Dim Zimmerbelegung As Boolean = False

        'neu aufziehen der Buttons
        If Buttonrotiert_eingetragen = True Then Buttonrotiert_loeschen()
        ' The flag is cleared after the old rotated entries are deleted, so the first
        ' Buttonrotiert_eintragen call of this build is passed False and every later one True.
        Buttonrotiert_eingetragen = False


        'Die gesammten Buttons und Tische vorbelegen, weil einige Sonderfunktionen vorhanden sind.
        ButtonDataset_erstellen(0, 13)

        'Alle vorhandenen Tische mit den Vernachlässigungen auf dem Tisch versehen.
        Tische_vernachlaessigt()

        'alle Buttons erstellen
        For Each cRow In dtButtonsAuslesen.Rows
            ' A new Button is created for every row, but it only reaches the panel in the
            ' TischButton = 1 branch.
            myButton = New Button
            Namebelegung = ""
            Namesbelegung = False

            blinkstopp = False
            Zimmerbelegung = False

            'Zimmernummer:
            nVertaeter = 0


            'Grad der Drehung
            zaehler = cRow("Winkel")

            'sichtbar ?
            If CType(cRow("Sichtbar"), Integer) = 1 Then

                'Position und Aussehen übernehmen
                'Position
                DoppelMehrfachButtonDX = CType(cRow("ButtonX"), Integer) * FaktorAufloesungX
                DoppelMehrfachButtonDY = CType(cRow("buttonY"), Integer) * FaktorAufloesungY

                'Bezeichnung
                Tischnr = Trim(CType(cRow("Bezeichnung"), String))

                'Belegung generell
                'Prüfen, ob in der Belegung ein Button enthalten ist
                For Each belegteTische In alBelegte_Tische
                    ' Both parses use the current culture, so whether an entry such as "12,5"
                    ' reads as 12.5 depends on its decimal separator. Double.Parse throws if the
                    ' entry is not a number. A label that is empty or not a number gives NaN, so
                    ' the range test never matches it and only the text comparison can.
                    values = Double.Parse(belegteTische)
                    If Not Double.TryParse(Trim(Tischnr), MaxValue) Then MaxValue = Double.NaN
                    MinValue = MaxValue + 0.99

                    ' MaxValue holds the lower bound and MinValue the upper one, despite the
                    ' names. For table "12" the range is 12 to 12.99, so an entry of 12 or 12.5
                    ' matches and 13 does not. The entry "12" matches both tests. Neither And nor
                    ' Or short-circuits here, so both comparisons always run.
                    If Trim(Tischnr) = belegteTische Or (values >= MaxValue And values <= MinValue) Then

                        If values >= MaxValue And values <= MinValue Then
                            Rotierte_Sitzgruppe = True
                        Else
                            Rotierte_Sitzgruppe = False
                        End If

                        'bei vater/Kind (nVertaeter=10)sehen die anderen bei mehrfachbelegungen des Tisches nicht die Tische, auch nicht in der Variante Stammgäste/Zimmerinhaber
                        If aktueller_Bediener <> "10" Then
                            Namesbelegung = True

                            If Rotierte_Sitzgruppe = True Then
                                'Tisch soll blinken, wenn die Farbe lila ist
                                blink = Tischrot_violett(CInt(Fix(values)), Rotierte_Sitzgruppe)
                            Else
                                'Tisch soll blinken, wenn die Farbe lila ist
                                blink = Tischrot_violett(CDbl(belegteTische))
                            End If

                            Rotierte_Sitzgruppe = False

                            'wenn belegt, den Button aus der Liste entfernen, um bei der weiteren durchsuchung Zeit sparen bzw. der Bediener, der 
                            'blokiert ist sieht, dass er nicht belegt ist.
                            alBelegte_Tische.Remove(belegteTische)
                            Exit For
                        End If
                    Else
                        ' A non-matching entry clears the flag. The flag can only end True through
                        ' the Exit For above, so it reflects the matching entry and not the last
                        ' one tried.
                        Namesbelegung = False
                    End If
                Next

                'Test, ob der Tisch vernachlässigt worden ist
                If Namesbelegung = True Then
                    ' Runs only for occupied tables. It relies on Tische_vernachlaessigt having
                    ' filled alTische_vernachlaessigt before the loop. A listed label sets
                    ' blinkstopp and turns a red table magenta.
                    For Each belegteTische In alTische_vernachlaessigt

                        If Trim(Tischnr) = belegteTische Then
                            blinkstopp = True
                            Exit For
                        Else
                            blinkstopp = False
                        End If
                    Next
                End If


                'Test, ob ein Tischnr vorhanden ist !!! 3000 Arbeit
                If Trim(Tischnr) = "0" Then
                    Tischnr = ""
                End If

                If Tischnr <> "" Then
                    ' A result of 0 means no room is linked, and the caption stays the bare table
                    ' number. Empty labels skip the lookup, so Zimmerbelegung keeps the False set
                    ' at the start of the row.
                    nVertaeter = Tischnr_Zimmerauslesen(Trim(Tischnr))
                    If nVertaeter = 0 Then
                        Zimmerbelegung = False
                    Else
                        Zimmerbelegung = True
                        ' The value "keindsvorhanden" is a marker for a room without a name. It
                        ' produces the one-line caption "12/XX 104 -" instead of the two-line
                        ' form.
                        Namebelegung = Tischbelegung_Nameauslesen(nVertaeter)
                        'wenn zimmerbelegung und keinIndividualgast ist, dann den Nachnamen auslesen
                    End If
                End If

                'Kodierungstext
                strBelegung = Trim(CType(cRow("ButtonTag"), String))

                'Anzahl der Belegung mit dem selben Button
                AnzahlButtons = Anzahlzusammengelegter_Tische(strBelegung)

                'Buttonbreite
                DoppelMehrfachButtonbreite = CType(cRow("SizeW"), Integer) * FaktorAufloesungX
                DoppelMehrfachButtonHoehe = CType(cRow("SizeH"), Integer) * FaktorAufloesungY

                'Tischfarbe
                Dim Tischfarbeort As Integer = CType(cRow("TischFarbe"), Integer)

                Dim TischRund As Integer = CType(cRow("TischRund"), Integer)

                'Tisch ist doppelt oder mehrfach
                Dim TischButtonAllein As Integer = CType(cRow("TischButton"), Integer)

                Dim Tischfarbe2 As Integer = CType(cRow("TischFarbe2"), Integer)

                Dim schriftfarbe As Integer = CType(cRow("Schriftfarbe"), Integer)
                ' Color.FromArgb(Integer) takes alpha from the top byte. A stored value of
                ' &H0000FF is pure blue with alpha 0 and so fully transparent. myButton is only
                ' placed on the panel in the TischButton = 1 branch.
                myButton.ForeColor = Color.FromArgb(schriftfarbe)


                'Schriftart
                Dim Schriftart As String = Trim(CType(cRow("Schriftart"), String))

                'Schriftgröße
                '16.04.2004 Schriftgröße wie die Tischplangröße 1920/1080 Monitor zu 800/600
                wert = CType(cRow("Schriftgroesse"), Single) * FaktorAufloesungX
                myButton.Font = New Font("" & Schriftart & "", wert, FontStyle.Regular)


                'Nachkommastelle
                Dim nKomma As Integer = CType(cRow("Tischkomma"), Integer)

                'Kodierungstest
                If Button_enabled(strBelegung) = True Then
                    Buttontext = False
                Else
                    Buttontext = True
                End If

                'doppeltisch hochkant
                If TischRund = 1 Then
                    ' Round and rotated tables swap the scale factors: width uses Y and height
                    ' uses X. With SizeW 100, FaktorAufloesungX 2.4 and FaktorAufloesungY 1.8, the
                    ' normal width is 240 but the round width is 180.
                    DoppelMehrfachButtonbreite = CType(cRow("SizeW"), Integer) * FaktorAufloesungY
                    DoppelMehrfachButtonHoehe = CType(cRow("SizeH"), Integer) * FaktorAufloesungX

                    'blau, wenn nur belegt
                    If Namesbelegung = True Then

                        'rot, wenn Tisch vom Zimmerinhaber in Gruppe als zusammengelegt in Gruppe angewählt worden ist
                        If blink = True Then

                            'lila, wenn Tisch vom Zimmerinhaber nach anfrage als lila gesetzt worden ist
                            If blinkstopp = True Then

                                'Button erzeugen
                                'rund
                                Dim OvalBT_blink As OvalButton = New OvalButton(Color.Magenta, Color.Magenta, FarbAngle, DoppelMehrfachButtonbreite, DoppelMehrfachButtonHoehe, 1, 0)

                                OvalBT_blink.SetBounds(DoppelMehrfachButtonDX, DoppelMehrfachButtonDY, DoppelMehrfachButtonbreite, DoppelMehrfachButtonHoehe)


                                'Test, ob eine Zimmernummer vorhanden ist
                                If Zimmerbelegung = False Then
                                    OvalBT_blink.text = Tischnr
                                Else
                                    If Namebelegung = "keindsvorhanden" Then
                                        OvalBT_blink.text = Tischnr & "/XX " & nVertaeter & " -"
                                    Else
                                        'Zeichen für Stammgast ist ein " + ", das in der DB hinter zimmmernr eingetragen ist
                                        If Zimmernr_istStammgast(nVertaeter) = False Then
                                            ' For table 12 and room 104, the caption is "12/ZI 104
                                            ' -" for a room guest or "12/SG 104 -" for a regular
                                            ' guest, with the name on a second line.
                                            OvalBT_blink.text = Tischnr & "/" & "ZI " & nVertaeter & " -" & Environment.NewLine _
                                                & "" & Namebelegung & ""
                                        Else
                                            OvalBT_blink.text = Tischnr & "/" & "SG " & nVertaeter & " -" & Environment.NewLine _
                                                & "" & Namebelegung & ""
                                        End If
                                    End If

                                End If


                                'zusätzliche Sachen
                                OvalBT_blink.Tag = strBelegung
                                ' Tag and Name both carry ButtonTag. Sub-table names are built
                                ' from the same value with ",10" and so on appended.
                                OvalBT_blink.Name = strBelegung

                                'Schriftfarbe
                                OvalBT_blink.ForeColor = Color.Black

                                'Schriftart und größe     
                                OvalBT_blink.Font = New Font("" & Schriftart & "", wert, FontStyle.Regular)

                                'Enabled
                                If Buttontext = True Then
                                    OvalBT_blink.Enabled = False
                                Else
                                    OvalBT_blink.Enabled = True
                                End If

                                'Button hinzufügen
                                pnl.Controls.Add(OvalBT_blink)

                            Else
                                'rund
                                Dim OvalBT_rot As OvalButton = New OvalButton(Color.Red, Color.Red, FarbAngle, DoppelMehrfachButtonbreite, DoppelMehrfachButtonHoehe, 1, 0)

                                OvalBT_rot.SetBounds(DoppelMehrfachButtonDX, DoppelMehrfachButtonDY, DoppelMehrfachButtonbreite, DoppelMehrfachButtonHoehe)

                                'Test, ob eine Zimmernummer vorhanden ist
                                If Zimmerbelegung = False Then
                                    OvalBT_rot.text = Tischnr
                                Else
                                    If Namebelegung = "keindsvorhanden" Then
                                        OvalBT_rot.text = Tischnr & "/XX " & nVertaeter & " -"
                                    Else
                                        'Zeichen für Stammgast ist ein " + ", das in der DB hinter zimmmernr eingetragen ist
                                        If Zimmernr_istStammgast(nVertaeter) = False Then
                                            OvalBT_rot.text = Tischnr & "/" & "ZI " & nVertaeter & " -" & Environment.NewLine _
                                                & "" & Namebelegung & ""
                                        Else
                                            OvalBT_rot.text = Tischnr & "/" & "SG " & nVertaeter & " -" & Environment.NewLine _
                                                & "" & Namebelegung & ""
                                        End If
                                    End If

                                End If


                                'zusätzliche Sachen
                                OvalBT_rot.Tag = strBelegung
                                OvalBT_rot.Name = strBelegung

                                'Schriftfarbe
                                OvalBT_rot.ForeColor = Color.Black

                                'Schriftart und größe     
                                OvalBT_rot.Font = New Font("" & Schriftart & "", wert, FontStyle.Regular)

                                'Enabled
                                If Buttontext = True Then
                                    OvalBT_rot.Enabled = False
                                Else
                                    OvalBT_rot.Enabled = True
                                End If

                                'Button hinzufügen
                                pnl.Controls.Add(OvalBT_rot)
                            End If
                        Else
                            'rund
                            Dim OvalBT_lila As OvalButton = New OvalButton(Farbe_fremdbelegt, Farbe_fremdbelegt, FarbAngle, DoppelMehrfachButtonbreite, DoppelMehrfachButtonHoehe, 1, 0)

                            OvalBT_lila.SetBounds(DoppelMehrfachButtonDX, DoppelMehrfachButtonDY, DoppelMehrfachButtonbreite, DoppelMehrfachButtonHoehe)

                            'Test, ob eine Zimmernummer vorhanden ist
                            If Zimmerbelegung = False Then
                                OvalBT_lila.text = Tischnr
                            Else
                                If Namebelegung = "keindsvorhanden" Then
                                    OvalBT_lila.text = Tischnr & "/XX " & nVertaeter & " -"
                                Else
                                    'Zeichen für Stammgast ist ein " + ", das in der DB hinter zimmmernr eingetragen ist
                                    If Zimmernr_istStammgast(nVertaeter) = False Then
                                        OvalBT_lila.text = Tischnr & "/" & "ZI " & nVertaeter & " -" & Environment.NewLine _
                                            & "" & Namebelegung & ""
                                    Else
                                        OvalBT_lila.text = Tischnr & "/" & "SG " & nVertaeter & " -" & Environment.NewLine _
                                            & "" & Namebelegung & ""
                                    End If
                                End If


                            End If

                            'zusätzliche Sachen
                            OvalBT_lila.Tag = strBelegung
                            OvalBT_lila.Name = strBelegung

                            'Schriftfarbe
                            OvalBT_lila.ForeColor = Color.Black

                            'Schriftart und größe     
                            OvalBT_lila.Font = New Font("" & Schriftart & "", wert, FontStyle.Regular)

                            'Enabled
                            If Buttontext = True Then
                                OvalBT_lila.Enabled = False
                            Else
                                OvalBT_lila.Enabled = True
                            End If

                            'Button hinzufügen
                            pnl.Controls.Add(OvalBT_lila)
                        End If
                    Else
                        'rund
                        Dim OvalBT As OvalButton = New OvalButton(Color.FromArgb(Tischfarbeort), Color.FromArgb(Tischfarbe2), FarbAngle, DoppelMehrfachButtonbreite, DoppelMehrfachButtonHoehe, 1, 0)

                        OvalBT.SetBounds(DoppelMehrfachButtonDX, DoppelMehrfachButtonDY, DoppelMehrfachButtonbreite, DoppelMehrfachButtonHoehe)

                        'Test, ob eine Zimmernummer vorhanden ist
                        If Zimmerbelegung = False Then
                            OvalBT.text = Tischnr
                        Else
                            If Namebelegung = "keindsvorhanden" Then
                                OvalBT.text = Tischnr & "/XX " & nVertaeter & " -"
                            Else
                                'Zeichen für Stammgast ist ein " + ", das in der DB hinter zimmmernr eingetragen ist
                                If Zimmernr_istStammgast(nVertaeter) = False Then
                                    OvalBT.text = Tischnr & "/" & "ZI " & nVertaeter & " -" & Environment.NewLine _
                                        & "" & Namebelegung & ""
                                Else
                                    OvalBT.text = Tischnr & "/" & "SG " & nVertaeter & " -" & Environment.NewLine _
                                        & "" & Namebelegung & ""
                                End If
                            End If


                        End If

                        'zusätzliche Sachen
                        OvalBT.Tag = strBelegung
                        OvalBT.Name = strBelegung

                        'Schriftfarbe
                        OvalBT.ForeColor = Color.FromArgb(schriftfarbe)

                        'Schriftart und größe     
                        OvalBT.Font = New Font("" & Schriftart & "", wert, FontStyle.Regular)

                        'Enabled
                        If Buttontext = True Then
                            OvalBT.Enabled = False
                        Else
                            OvalBT.Enabled = True
                        End If

                        'Button hinzufügen
                        pnl.Controls.Add(OvalBT)
                    End If

                    'Nachkommatisch
                    For zeilen As Integer = 0 To nKomma - 1

                        Dim i_text As Integer
                        ' Sub-table suffixes run 10, 20, 30 and so on. For ButtonTag "T5" and
                        ' Tischkomma 3, the hidden buttons are named and tagged "T5,10", "T5,20",
                        ' "T5,30".
                        i_text = (zeilen + 1) * 10


                        'rund
                        Dim OvalBT_komma As OvalButton = New OvalButton(Color.FromArgb(Tischfarbeort), Color.FromArgb(Tischfarbe2), FarbAngle, DoppelMehrfachButtonbreite, TischTeilungWidth, 1, 0)

                        ' Sub-tables start one main-button height to the right of DX and then step
                        ' by TischTeilungWidth plus 2. With DX 100, height 60 and
                        ' TischTeilungWidth 40 they sit at 162, 204, 246. The constructor gets
                        ' TischTeilungWidth as height, but SetBounds here uses the full main size.
                        OvalBT_komma.SetBounds(DoppelMehrfachButtonDX + DoppelMehrfachButtonHoehe + (TischTeilungWidth * zeilen + ((zeilen + 1) * 2)), DoppelMehrfachButtonDY, DoppelMehrfachButtonbreite, DoppelMehrfachButtonHoehe)


                        OvalBT_komma.text = ("," & i_text & "")
                        'zusätzliche Sachen
                        OvalBT_komma.Tag = strBelegung & "," & i_text & ""

                        'Name des Buttons
                        OvalBT_komma.Name = strBelegung & "," & i_text & ""

                        'Schriftfarbe
                        OvalBT_komma.ForeColor = Color.FromArgb(schriftfarbe)

                        'Schriftart und größe     
                        OvalBT_komma.Font = New Font("" & Schriftart & "", wert, FontStyle.Regular)

                        'Enabled
                        If Buttontext = True Then
                            OvalBT_komma.Enabled = False
                        Else
                            OvalBT_komma.Enabled = True
                        End If

                        ' Sub-table buttons always start hidden. Tischkomma 0 or less creates
                        ' none.
                        OvalBT_komma.Visible = False
                        'Button hinzufügen
                        pnl.Controls.Add(OvalBT_komma)

                        ' Called once per sub-table, right after it is added, so each call sees
                        ' every sub-button created so far for this table. True is passed for oval
                        ' tables and False for rectangular ones.
                        Kommatische_verschieben(pnl, strBelegung, True)

                    Next


                ElseIf TischButtonAllein = 1 Then
                    'normaler Button und Tischfarbe = Farbe2 oder der rahmen negativ um das doppelte wird innenfarbe
                    'Tischfarbe über die Farbe des Haupttisches einem Rahmen ähnlich

                    myButton.SetBounds(DoppelMehrfachButtonDX, DoppelMehrfachButtonDY, DoppelMehrfachButtonbreite, DoppelMehrfachButtonHoehe)

                    'Test, ob eine Zimmernummer vorhanden ist
                    If Zimmerbelegung = False Then
                        myButton.Text = Tischnr
                    Else
                        If Namebelegung = "keindsvorhanden" Then
                            myButton.Text = Tischnr & "/XX " & nVertaeter & " -"
                        Else
                            'Zeichen für Stammgast ist ein " + ", das in der DB hinter zimmmernr eingetragen ist
                            If Zimmernr_istStammgast(nVertaeter) = False Then
                                myButton.Text = Tischnr & "/" & "ZI " & nVertaeter & " -" & Environment.NewLine _
                                    & "" & Namebelegung & ""
                            Else
                                myButton.Text = Tischnr & "/" & "SG " & nVertaeter & " -" & Environment.NewLine _
                                    & "" & Namebelegung & ""
                            End If

                        End If
                    End If

                    'zusätzliche Sachen
                    myButton.Tag = strBelegung
                    myButton.Name = strBelegung

                    'Schriftfarbe
                    myButton.ForeColor = Color.FromArgb(schriftfarbe)


                    'Schriftart und größe     
                    myButton.Font = New Font("" & Schriftart & "", wert, FontStyle.Regular)


                    ' Colour rules, shared with the oval branches: occupied with blink and
                    ' blinkstopp is magenta, occupied with blink only is red, occupied otherwise
                    ' is Farbe_fremdbelegt, and free is TischFarbe.
                    If Namesbelegung = True Then

                        'lila, wenn belegt
                        If blink = True Then

                            'lila, wenn Tisch von einem gruppenteilnehmer angefragt als lila gesetzt worden ist
                            If blinkstopp = True Then
                                myButton.BackColor = Color.Magenta
                            Else
                                myButton.BackColor = Color.Red
                            End If
                        Else
                            myButton.BackColor = Farbe_fremdbelegt
                        End If

                        ' Occupied tables always get black text and ignore the row's Schriftfarbe.
                        myButton.ForeColor = Color.Black

                    Else
                        ' TischFarbe2 plays no part for this button type. Only oval buttons use
                        ' it, and only when free.
                        myButton.BackColor = Color.FromArgb(Tischfarbeort)
                    End If


                    'Enabled
                    If Buttontext = True Then
                        myButton.Enabled = False
                    Else
                        myButton.Enabled = True
                    End If


                    'Button in das Panel einsetzten
                    AddHandler myButton.MouseUp, AddressOf Button_MouseUp
                    AddHandler myButton.MouseMove, AddressOf Button_MouseMove
                    AddHandler myButton.MouseDown, AddressOf Button_MouseDown
                    pnl.Controls.Add(myButton)

                    For zeilen As Integer = 0 To nKomma - 1
                            ' Komma erzeugern


                            Dim bt As System.Windows.Forms.Button = New Button


                            Dim i_text As Integer
                            i_text = (zeilen + 1) * 10

                            Dim demension As Integer
                            ' demension is chosen so that the width below comes out as
                            ' TischTeilungWidth. With a width of 120 and TischTeilungWidth 40,
                            ' demension is 80 and the sub-button is 40 wide.
                            demension = DoppelMehrfachButtonbreite - TischTeilungWidth

                            ' Rectangular sub-tables begin right after the main button's width,
                            ' with a 2 px gap each. With DX 100 and width 120 they sit at 222,
                            ' 264, 306.
                            bt.SetBounds(DoppelMehrfachButtonDX + DoppelMehrfachButtonbreite + 2 * (zeilen + 1) + zeilen * TischTeilungWidth, DoppelMehrfachButtonDY, DoppelMehrfachButtonbreite - demension, DoppelMehrfachButtonHoehe)
                            bt.Text = ("," & i_text & "")
                            'zusätzliche Sachen
                            bt.Tag = strBelegung & "," & i_text & ""

                            'Name des Buttons
                            bt.Name = strBelegung & "," & i_text & ""

                            'Schriftfarbe
                            bt.ForeColor = Color.FromArgb(schriftfarbe)

                            'Schriftart und größe     
                            bt.Font = New Font("" & Schriftart & "", wert, FontStyle.Regular)

                            'Farbe
                            bt.BackColor = Color.FromArgb(Tischfarbeort)

                            'Enabled
                            If Buttontext = True Then
                                bt.Enabled = False
                            Else
                                bt.Enabled = True
                            End If


                            AddHandler bt.MouseUp, AddressOf Button_MouseUp
                            AddHandler bt.MouseMove, AddressOf Button_MouseMove
                            AddHandler bt.MouseDown, AddressOf Button_MouseDown

                            bt.Visible = False
                            pnl.Controls.Add(bt)

                            Kommatische_verschieben(pnl, strBelegung, False)
                    Next


                Else
                    'Tischfarbe über die Farbe des Haupttisches einem Rahmen ähnlich

                    'Button rotieren
                    'Buttondateien rotieren im Array rotierteButtons speichern
                    'Drehen des Buttons in der rotierung
                    DoppelMehrfachButtonbreite = CType(cRow("SizeW"), Integer) * FaktorAufloesungY
                    DoppelMehrfachButtonHoehe = CType(cRow("SizeH"), Integer) * FaktorAufloesungX

                    'Merken, als welcher Winkel es eingetragen worden ist.
                    clsRotieren.rotWinkel = zaehler

                    'Speicherplatz sparen bei eingangssichtbares bearbeiten
                    If zaehler <> 0 Then
                        'nur den ersten eintragen, wenn es nicht der erste button ist
                        If Buttonrotiert_eingetragen = False Then
                            ' Both branches make the same call. The only difference is the flag
                            ' value it receives, False only for the first rotated button of this
                            ' build, before it is set.
                            Buttonrotiert_eintragen(Buttonrotiert_eingetragen, strBelegung)
                            Buttonrotiert_eingetragen = True

                        Else
                            Buttonrotiert_eintragen(Buttonrotiert_eingetragen, strBelegung)
                        End If
                    End If

                    'doppeltisch querformat
                    If Namesbelegung = True Then

                        'rot, wenn Tisch vom Zimmerinhaber in Gruppe angewählt worden ist
                        If blink = True Then

                            'lila, wenn Tisch vom Zimmerinhaber nach anfrage als lila gesetzt worden ist
                            If blinkstopp = True Then
                                'Button erzeugen
                                Dim OvalBT_blink As OvalButton = New OvalButton(Color.Magenta, Color.Magenta, FarbAngle, DoppelMehrfachButtonbreite, DoppelMehrfachButtonHoehe, 0, 0)


                                'Swap bei Winkel größer 90 grad
                                If clsRotieren.rotWinkel > 90 Then
                                    ' For angles above 90 the button is moved left by
                                    ' clsRotieren.ErsterWert. The value is read after
                                    ' Buttonrotiert_eintragen has already run for this row.
                                    ' rotWinkel is shared state and must be set before this test,
                                    ' as it is above.
                                    OvalBT_blink.SetBounds(DoppelMehrfachButtonDX - clsRotieren.ErsterWert, DoppelMehrfachButtonDY, DoppelMehrfachButtonbreite, DoppelMehrfachButtonHoehe)
                                Else
                                    OvalBT_blink.SetBounds(DoppelMehrfachButtonDX, DoppelMehrfachButtonDY, DoppelMehrfachButtonbreite, DoppelMehrfachButtonHoehe)
                                End If

                                'Test, ob eine Zimmernummer vorhanden ist
                                If Zimmerbelegung = False Then
                                    OvalBT_blink.text = Tischnr
                                Else
                                    If Namebelegung = "keindsvorhanden" Then
                                        OvalBT_blink.text = Tischnr & "/XX " & nVertaeter & " -"
                                    Else
                                        'Zeichen für Stammgast ist ein " + ", das in der DB hinter zimmmernr eingetragen ist
                                        If Zimmernr_istStammgast(nVertaeter) = False Then
                                            OvalBT_blink.text = Tischnr & "/" & "ZI " & nVertaeter & " -" & Environment.NewLine _
                                                & "" & Namebelegung & ""
                                        Else
                                            OvalBT_blink.text = Tischnr & "/" & "SG " & nVertaeter & " -" & Environment.NewLine _
                                                & "" & Namebelegung & ""
                                        End If
                                    End If

                                End If

                                'zusätzliche Sachen
                                OvalBT_blink.Tag = strBelegung
                                OvalBT_blink.Name = strBelegung

                                'Schriftfarbe
                                OvalBT_blink.ForeColor = Color.Black

                                'Schriftart und größe     
                                OvalBT_blink.Font = New Font("" & Schriftart & "", wert, FontStyle.Regular)

                                'Enabled
                                If Buttontext = True Then
                                    OvalBT_blink.Enabled = False
                                Else
                                    OvalBT_blink.Enabled = True
                                End If

                                'Button hinzufügen
                                pnl.Controls.Add(OvalBT_blink)

                            Else
                                'Button erzeugen
                                Dim OvalBT_rot As OvalButton = New OvalButton(Color.Red, Color.Red, FarbAngle, DoppelMehrfachButtonbreite, DoppelMehrfachButtonHoehe, 0, 0)


                                'Swap bei Winkel größer 90 grad
                                If clsRotieren.rotWinkel > 90 Then
                                    OvalBT_rot.SetBounds(DoppelMehrfachButtonDX - clsRotieren.ErsterWert, DoppelMehrfachButtonDY, DoppelMehrfachButtonbreite, DoppelMehrfachButtonHoehe)
                                Else
                                    OvalBT_rot.SetBounds(DoppelMehrfachButtonDX, DoppelMehrfachButtonDY, DoppelMehrfachButtonbreite, DoppelMehrfachButtonHoehe)
                                End If

                                'Test, ob eine Zimmernummer vorhanden ist
                                If Zimmerbelegung = False Then
                                    OvalBT_rot.text = Tischnr
                                Else
                                    If Namebelegung = "keindsvorhanden" Then
                                        OvalBT_rot.text = Tischnr & "/XX " & nVertaeter & " -"
                                    Else
                                        'Zeichen für Stammgast ist ein " + ", das in der DB hinter zimmmernr eingetragen ist
                                        If Zimmernr_istStammgast(nVertaeter) = False Then
                                            OvalBT_rot.text = Tischnr & "/" & "ZI " & nVertaeter & " -" & Environment.NewLine _
                                                & "" & Namebelegung & ""
                                        Else
                                            OvalBT_rot.text = Tischnr & "/" & "SG " & nVertaeter & " -" & Environment.NewLine _
                                                & "" & Namebelegung & ""
                                        End If
                                    End If

                                End If


                                'zusätzliche Sachen
                                OvalBT_rot.Tag = strBelegung
                                OvalBT_rot.Name = strBelegung

                                'Schriftfarbe
                                OvalBT_rot.ForeColor = Color.Black

                                'Schriftart und größe     
                                OvalBT_rot.Font = New Font("" & Schriftart & "", wert, FontStyle.Regular)

                                'Enabled
                                If Buttontext = True Then
                                    OvalBT_rot.Enabled = False
                                Else
                                    OvalBT_rot.Enabled = True
                                End If

                                'Button hinzufügen
                                pnl.Controls.Add(OvalBT_rot)

                            End If

                        Else
                            'Button erzeugen
                            Dim OvalBT_lila As OvalButton = New OvalButton(Farbe_fremdbelegt, Farbe_fremdbelegt, FarbAngle, DoppelMehrfachButtonbreite, DoppelMehrfachButtonHoehe, 0, 0)


                            'Swap bei Winkel größer 90 grad
                            If clsRotieren.rotWinkel > 90 Then
                                OvalBT_lila.SetBounds(DoppelMehrfachButtonDX - clsRotieren.ErsterWert, DoppelMehrfachButtonDY, DoppelMehrfachButtonbreite, DoppelMehrfachButtonHoehe)
                            Else
                                OvalBT_lila.SetBounds(DoppelMehrfachButtonDX, DoppelMehrfachButtonDY, DoppelMehrfachButtonbreite, DoppelMehrfachButtonHoehe)
                            End If

                            'Test, ob eine Zimmernummer vorhanden ist
                            If Zimmerbelegung = False Then
                                OvalBT_lila.text = Tischnr
                            Else
                                If Namebelegung = "keindsvorhanden" Then
                                    OvalBT_lila.text = Tischnr & "/XX " & nVertaeter & " -"
                                Else
                                    'Zeichen für Stammgast ist ein " + ", das in der DB hinter zimmmernr eingetragen ist
                                    If Zimmernr_istStammgast(nVertaeter) = False Then
                                        OvalBT_lila.text = Tischnr & "/" & "ZI " & nVertaeter & " -" & Environment.NewLine _
                                            & "" & Namebelegung & ""
                                    Else
                                        OvalBT_lila.text = Tischnr & "/" & "SG " & nVertaeter & " -" & Environment.NewLine _
                                            & "" & Namebelegung & ""
                                    End If
                                End If

                            End If

                            'zusätzliche Sachen
                            OvalBT_lila.Tag = strBelegung
                            OvalBT_lila.Name = strBelegung

                            'Schriftfarbe
                            OvalBT_lila.ForeColor = Color.Black

                            'Schriftart und größe     
                            OvalBT_lila.Font = New Font("" & Schriftart & "", wert, FontStyle.Regular)

                            'Enabled
                            If Buttontext = True Then
                                OvalBT_lila.Enabled = False
                            Else
                                OvalBT_lila.Enabled = True
                            End If

                            'Button hinzufügen
                            pnl.Controls.Add(OvalBT_lila)
                        End If
                    Else
                        'Button erzeugen
                        Dim OvalBT As OvalButton = New OvalButton(Color.FromArgb(Tischfarbeort), Color.FromArgb(Tischfarbe2), FarbAngle, DoppelMehrfachButtonbreite, DoppelMehrfachButtonHoehe, 0, 0)


                        'Swap bei Winkel größer 90 grad
                        If clsRotieren.rotWinkel > 90 Then
                            OvalBT.SetBounds(DoppelMehrfachButtonDX - clsRotieren.ErsterWert, DoppelMehrfachButtonDY, DoppelMehrfachButtonbreite, DoppelMehrfachButtonHoehe)
                        Else
                            OvalBT.SetBounds(DoppelMehrfachButtonDX, DoppelMehrfachButtonDY, DoppelMehrfachButtonbreite, DoppelMehrfachButtonHoehe)
                        End If


                        'Test, ob eine Zimmernummer vorhanden ist
                        If Zimmerbelegung = False Then
                            OvalBT.text = Tischnr
                        Else
                            If Namebelegung = "keindsvorhanden" Then
                                OvalBT.text = Tischnr & "/XX " & nVertaeter & " -"
                            Else
                                'Zeichen für Stammgast ist ein " + ", das in der DB hinter zimmmernr eingetragen ist
                                If Zimmernr_istStammgast(nVertaeter) = False Then
                                    OvalBT.text = Tischnr & "/" & "ZI " & nVertaeter & " -" & Environment.NewLine _
                                        & "" & Namebelegung & ""
                                Else
                                    OvalBT.text = Tischnr & "/" & "SG " & nVertaeter & " -" & Environment.NewLine _
                                        & "" & Namebelegung & ""
                                End If
                            End If

                        End If

                        'zusätzliche Sachen
                        OvalBT.Tag = strBelegung
                        OvalBT.Name = strBelegung


                        'Schriftfarbe
                        OvalBT.ForeColor = Color.FromArgb(schriftfarbe)

                        'Schriftart und größe     
                        OvalBT.Font = New Font("" & Schriftart & "", wert, FontStyle.Regular)

                        'Enabled
                        If Buttontext = True Then
                            OvalBT.Enabled = False
                        Else
                            OvalBT.Enabled = True
                        End If

                        'Button hinzufügen
                        pnl.Controls.Add(OvalBT)
                    End If

                    'Komma Tische für die Doppel und Mehrfachtische
                    For zeilen As Integer = 0 To nKomma - 1

                        Dim i_text As Integer
                        i_text = (zeilen + 1) * 10

                        ' With angle 0 the sub-table is built TischTeilungWidth high, otherwise
                        ' square. Both then get the same bounds from SetBounds.
                        If zaehler = 0 Then
                            'rund
                            Dim OvalBT_komma As OvalButton = New OvalButton(Color.FromArgb(Tischfarbeort), Color.FromArgb(Tischfarbe2), FarbAngle, DoppelMehrfachButtonbreite, TischTeilungWidth, 0, 0)

                            OvalBT_komma.SetBounds(DoppelMehrfachButtonDX + (DoppelMehrfachButtonHoehe) + (TischTeilungWidth * zeilen + ((zeilen + 1) * 2)), DoppelMehrfachButtonDY, DoppelMehrfachButtonbreite, DoppelMehrfachButtonHoehe)

                            OvalBT_komma.text = ("," & i_text & "")
                            'zusätzliche Sachen
                            OvalBT_komma.Tag = strBelegung & "," & i_text & ""
                            'Name des Buttons
                            OvalBT_komma.Name = strBelegung & "," & i_text & ""

                            'Schriftfarbe
                            OvalBT_komma.ForeColor = Color.FromArgb(schriftfarbe)

                            'Schriftart und größe     
                            OvalBT_komma.Font = New Font("" & Schriftart & "", wert, FontStyle.Regular)

                            'Enabled
                            If Buttontext = True Then
                                OvalBT_komma.Enabled = False
                            Else
                                OvalBT_komma.Enabled = True
                            End If

                            OvalBT_komma.Visible = False
                            'Button hinzufügen
                            pnl.Controls.Add(OvalBT_komma)
                        Else
                            'rund
                            Dim OvalBT_komma As OvalButton = New OvalButton(Color.FromArgb(Tischfarbeort), Color.FromArgb(Tischfarbe2), FarbAngle, TischTeilungWidth, TischTeilungWidth, 0, 0)

                            OvalBT_komma.SetBounds(DoppelMehrfachButtonDX + (DoppelMehrfachButtonHoehe) + (TischTeilungWidth * zeilen + ((zeilen + 1) * 2)), DoppelMehrfachButtonDY, DoppelMehrfachButtonbreite, DoppelMehrfachButtonHoehe)

                            OvalBT_komma.text = ("," & i_text & "")
                            'zusätzliche Sachen
                            OvalBT_komma.Tag = strBelegung & "," & i_text & ""
                            'Name des Buttons
                            OvalBT_komma.Name = strBelegung & "," & i_text & ""

                            'Schriftfarbe
                            OvalBT_komma.ForeColor = Color.FromArgb(schriftfarbe)

                            'Schriftart und größe     
                            OvalBT_komma.Font = New Font("" & Schriftart & "", wert, FontStyle.Regular)

                            'Enabled
                            If Buttontext = True Then
                                OvalBT_komma.Enabled = False
                            Else
                                OvalBT_komma.Enabled = True
                            End If

                            OvalBT_komma.Visible = False
                            'Button hinzufügen
                            pnl.Controls.Add(OvalBT_komma)
                        End If

                        Kommatische_verschieben(pnl, strBelegung, True)

                    Next

                End If

            End If

        Next

    End Sub

End Class
