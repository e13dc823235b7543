' Builds the table controls of the current plan on the panel returned by aktPanel: one control for
' each visible row of dtButtonsAuslesen, plus optional hidden comma sub-controls. It first removes
' rotated-button registrations left from an earlier build. It then fills the dataset and runs
' Tische_vernachlaessigt before the row loop, which reads dtButtonsAuslesen and
' alTische_vernachlaessigt. For each row it matches the description against alBelegte_Tische to
' pick an occupied colour and resolves a room number and guest name for the label. It then creates
' a round OvalButton, a plain Button with mouse handlers, or a possibly rotated OvalButton.
' Matched entries are removed from alBelegte_Tische, and the Buttonrotiert_eingetragen flag and
' clsRotieren.rotWinkel are shared with the rotation helpers.
Imports System.Data.OleDb
Imports System.Drawing.Drawing2D
Imports System.Math

Partial Public Class frmTischplan
    Inherits Form


    'Template-Buttons erstellen
    Private Sub CreatenurButtons()

        'Template-Buttons
        Dim intTischWinkel As Integer = 0
        ' Every control created below is added to this one panel; it is fetched once, before the
        ' loop, so all rows land on the same layout.
        Dim pnLayout As Panel
        Dim strTischBez As String
        Dim lngTischColor As Integer
        Dim lngTischColor2 As Integer
        Dim lngTischButton As Integer
        Dim lngTischSchriftfarbe As Integer
        Dim lngButtonHoehe As Integer
        Dim lngTischRund As Integer
        Dim strSchriftart As String
        Dim sngSchriftgroesse As Single
        Dim strTischTag As String
        Dim booZimmerBelegt As Boolean = False
        Dim lngTischKommata As Integer
        Dim blnDeaktivated As Boolean
        Dim lngButtonBreite As Integer
        Dim lngTischpositionx As Integer
        Dim lngTischpositiony As Integer
        Dim boTischRot_Violett As Boolean
        Dim boTischExklusiv As Boolean = False
        Dim booAktiveBelegung As Boolean = False
        Dim lngKom As Integer
        Dim intTeilWert As Integer
        Dim lngTeilungWidth As Integer
        ' Working values for the occupancy range test: the parsed occupied entry, the parsed table
        ' description, and that description plus 0.99 as the upper bound.
        Dim dblTischzahl_danebenbelegung As Double = 0
        Dim dblTischzahl_alteButtonbelegung As Double = 0
        Dim dblTischzahl_danebenbelegung2 As Double = 0
        Dim kachel As String
        Dim booDatenTischFuerZimmerVorhanden As Boolean = False
        Dim strNameZiBelegt As String
        Dim lngTischzimmerNr As Long
        Dim schluessel As String
        Dim intVerbundeneTische As Integer


        'Wenn vorher rotierte Buttons auf dem Template waren, löschen
        If Buttonrotiert_eingetragen = True Then
            ' Buttonrotiert_eingetragen is a field that survives between calls, so registrations
            ' from the previous build are cleared first; resetting it right after lets the first
            ' rotated table of this build be recognised again further down.
            Buttonrotiert_loeschen()
        End If

        Buttonrotiert_eingetragen = False

        'Labeldaten-Datasets in dtButtonsAuslesen erstellen/enthält alle Buttons, die auf dem Tischplan gespeichert sind
        pnLayout = aktPanel()
        ' Must run before the loop, which enumerates dtButtonsAuslesen row by row.
        ButtonDataset_erstellen(0, 13)

        'Tische lt. eingetragener Datei vernachlässigen
        Tische_vernachlaessigt()


        'für jeden Button des aktuellen Plans:
        For Each cRow In dtButtonsAuslesen.Rows
            '06.03.2015 Modification Activation des gruppes
            schluessel = Trim(cRow("ButtonTag"))
            ' Rows whose trimmed ButtonTag begins with "Zusa" (case-sensitive) produce no control
            ' and skip all occupancy matching, so they can never consume an entry of
            ' alBelegte_Tische.
            If schluessel.StartsWith("Zusa") Then
                Continue For
            Else

                ' A fresh plain Button for each row; it receives font and colour in every visible
                ' row but is added to the panel only in the TischButton branch.
                Dim Template_Button As New Button
                ' Per-row resets, so a label name, room number or exclusive mark from the previous
                ' row cannot leak into this one; booZimmerBelegt is instead reset inside the match
                ' loop.
                strNameZiBelegt = ""
                booAktiveBelegung = False
                boTischExklusiv = False
                booDatenTischFuerZimmerVorhanden = False
                lngTischzimmerNr = 0

                ' Read before the visibility check, but only the rotated branch uses it, through
                ' clsRotieren.rotWinkel and the comma sub-controls.
                intTischWinkel = cRow("Winkel")

                ' Any Sichtbar value other than 1 skips the whole row, so hidden tables neither
                ' get a control nor remove an entry from alBelegte_Tische.
                If CInt(cRow("Sichtbar")) = 1 Then
                    'Wenn Tisch sichtbar geschaltet ist,
                    'Tischpositionen festlegen - x/y

                    lngTischpositionx = CInt(CInt(cRow("ButtonX")) * FaktorAufloesungX)
                    ' Stored coordinates are scaled per axis and rounded by CInt, which rounds
                    ' halves to even: ButtonX 101 with FaktorAufloesungX 1.5 gives 151.5, stored
                    ' as 152; buttony 40 with FaktorAufloesungY 0.5 gives 20.
                    lngTischpositiony = CInt(CInt(cRow("buttony")) * FaktorAufloesungY)
                    ' The trimmed description is the key for the occupancy, exclusive and room
                    ' lookups and becomes the button text.
                    strTischBez = Trim(cRow("Bezeichnung"))

                    'Wenn der Tisch gerade von einem anderen Bediener belegt ist ...

                    For Each kachel In alBelegte_Tische

                        ' Both the occupied entry and this row's Bezeichnung are parsed as
                        ' numbers under the current culture. A non-numeric or empty value never
                        ' matches by range, only by identical text. This runs before the
                        ' "0" check further down.
                        If Not Double.TryParse(kachel, dblTischzahl_danebenbelegung) Then dblTischzahl_danebenbelegung = Double.NaN
                        ' Failed parses become NaN, and every comparison with NaN is False, so the
                        ' range test below cannot match for such values.
                        If Not Double.TryParse(Trim(strTischBez), dblTischzahl_alteButtonbelegung) Then dblTischzahl_alteButtonbelegung = Double.NaN
                        ' Upper bound of the range. Description 12 accepts any occupied value from
                        ' 12 to 12.99, so an entry that parses to 12.5 (written 12,5 under a
                        ' culture with a decimal comma) belongs to table 12, while 13 does not.
                        dblTischzahl_danebenbelegung2 = dblTischzahl_alteButtonbelegung + 0.99

                        ' Match by identical text or by range. A numeric description that matches
                        ' by text also matches by range, because x lies between x and x + 0.99, so
                        ' only a non-numeric identical text reaches the text-only case.
                        If Trim(strTischBez) = kachel _
                        Or (dblTischzahl_danebenbelegung >= dblTischzahl_alteButtonbelegung And dblTischzahl_danebenbelegung <= dblTischzahl_danebenbelegung2) Then
                            ' booZimmerBelegt records whether the match came from the range test,
                            ' which selects the two-argument Tischrot_violett call below.
                            If dblTischzahl_danebenbelegung >= dblTischzahl_alteButtonbelegung And dblTischzahl_danebenbelegung <= dblTischzahl_danebenbelegung2 Then
                                booZimmerBelegt = True
                            Else
                                booZimmerBelegt = False
                            End If

                            ' When aktueller_Bediener is "10", a match changes nothing: the entry
                            ' stays in the list, the loop keeps going, and booAktiveBelegung keeps
                            ' its value until a non-matching entry sets it to False.
                            If aktueller_Bediener <> "10" Then
                                booAktiveBelegung = True
                                'Prüfen, ob der belegte Tisch eine Reservierung ist
                                'Nuance-Reservierungen bekommen einen ungbraunen Hintergrund
                                'Zimmer-Reservierungen einen hellvioletten

                                If booZimmerBelegt = True Then
                                    ' Range hit: Fix truncates the occupied value toward zero, so
                                    ' 12.5 is passed as 12, together with the range flag.
                                    boTischRot_Violett = Tischrot_violett(CInt(Fix(dblTischzahl_danebenbelegung)), booZimmerBelegt)
                                Else
                                    ' Reached only by a text match whose description did not parse
                                    ' as a number above.
                                    boTischRot_Violett = Tischrot_violett(CDbl(kachel))
                                End If
                                ' Cleared here because booZimmerBelegt is not reset at the start
                                ' of each row.
                                booZimmerBelegt = False
                                ' The consumed entry is removed, so the same occupied entry cannot
                                ' colour a second table later in this build.
                                alBelegte_Tische.Remove(kachel)
                                ' Leaving the loop keeps booAktiveBelegung True; another pass
                                ' would reset it to False on the next non-matching entry.
                                Exit For
                            End If
                        Else
                            booAktiveBelegung = False
                        End If
                    Next

                    ' The exclusive mark is only looked for on occupied tables; a free table keeps
                    ' the False set at the start of the row.
                    If booAktiveBelegung = True Then
                        For Each kachel In alTische_vernachlaessigt

                            ' Exact match of the trimmed description against the entries of
                            ' alTische_vernachlaessigt; Exit For keeps a hit from being
                            ' overwritten by a later entry.
                            If Trim(strTischBez) = kachel Then
                                'Tisch,auf den der Service geht, wird als Exklusiv gekennzeichnet
                                boTischExklusiv = True
                                Exit For
                            Else
                                boTischExklusiv = False
                            End If
                        Next
                    End If

                    ' The description "0" is turned into an empty label, so the room lookup below
                    ' is skipped for it as well.
                    If Trim(strTischBez) = "0" Then
                        strTischBez = ""
                    End If
                    ' Empty descriptions keep lngTischzimmerNr at 0 and
                    ' booDatenTischFuerZimmerVorhanden False, so every branch below shows just the
                    ' bare (here empty) text.
                    If strTischBez <> "" Then
                        'Aktuelle Nr des Zimmers ist lngTischzimmerNr
                        lngTischzimmerNr = Tischnr_Zimmerauslesen(Trim(strTischBez))
                        ' A room number of 0 means no room is tied to this table, and the label
                        ' stays the bare description.
                        If lngTischzimmerNr = 0 Then
                            booDatenTischFuerZimmerVorhanden = False
                        Else
                            ' With a room found, the guest name fetched next decides between the
                            ' /XX, /ZI and /SG label forms built in every branch below.
                            booDatenTischFuerZimmerVorhanden = True

                            'Prüfen, ob der eingetragene Gast für diesen Tisch schon da ist
                            strNameZiBelegt = Tischbelegung_Nameauslesen(lngTischzimmerNr)
                        End If
                    End If

                    ' Same value as schluessel; it becomes Tag and Name of the main control, and
                    ' the comma sub-controls append ",10", ",20" and so on to it.
                    strTischTag = Trim(cRow("ButtonTag"))

                    intVerbundeneTische = Anzahlzusammengelegter_Tische(strTischTag)

                    'Größe des Tisches 
                    lngButtonBreite = CInt(CInt(cRow("SizeW")) * FaktorAufloesungX)
                    ' Default size, scaled like the position (SizeW with the X factor, SizeH with
                    ' the Y factor); the round and rotated branches recompute it with the factors
                    ' swapped.
                    lngButtonHoehe = CInt(CInt(cRow("SizeH")) * FaktorAufloesungY)

                    ' The stored colour values are 32-bit ARGB integers passed to Color.FromArgb,
                    ' so the top byte is alpha: -65536 (&HFFFF0000) gives opaque red, while a
                    ' value with a zero top byte gives a fully transparent colour.
                    lngTischColor = cRow("TischFarbe")

                    lngTischRund = cRow("TischRund")

                    lngTischButton = cRow("TischButton")

                    lngTischColor2 = cRow("TischFarbe2")

                    lngTischSchriftfarbe = cRow("Schriftfarbe")
                    ' Set on Template_Button for every visible row; the OvalButtons in the other
                    ' branches receive their own font colour further down.
                    Template_Button.ForeColor = Color.FromArgb(lngTischSchriftfarbe)

                    strSchriftart = Trim(cRow("Schriftart"))

                    ' Font size scales with the horizontal factor only: size 10 at
                    ' FaktorAufloesungX 1.2 becomes 12.
                    sngSchriftgroesse = CSng(cRow("Schriftgroesse")) * FaktorAufloesungX
                    ' Built from the stored font name and the scaled size; each OvalButton below
                    ' builds its own Font from the same two values.
                    Template_Button.Font = New Font("" & strSchriftart & "", sngSchriftgroesse, FontStyle.Regular)
                    ' Number of comma sub-controls; 0 or a negative value makes each comma loop
                    ' below run zero times.
                    lngTischKommata = cRow("Tischkomma")

                    'In stsubs.vb deaktivierten Buttons "blnDeaktivated" auf True setzen
                    If Button_enabled(strTischTag) = True Then
                        ' blnDeaktivated is applied to the main control and to each of its comma
                        ' sub-controls alike.
                        blnDeaktivated = False
                    Else
                        blnDeaktivated = True
                    End If

                    'Tischbuttonparameter festlegen
                    'rund?
                    If lngTischRund = 1 Then
                        'dann rund verzeichnen und Maße in x/y vertauschen
                        lngButtonBreite = CInt(CInt(cRow("SizeW")) * FaktorAufloesungY)
                        ' Width now uses the Y factor and height the X factor: SizeW 80 and SizeH
                        ' 40 with X 1.5 and Y 1.0 give 80 by 60 instead of 120 by 40.
                        lngButtonHoehe = CInt(CInt(cRow("SizeH")) * FaktorAufloesungX)

                        ' Colour choice shared by all three branches. Occupied with
                        ' Tischrot_violett True gives magenta when exclusive and red otherwise;
                        ' occupied with False gives Farbe_fremdbelegt; a free table uses its
                        ' stored TischFarbe and TischFarbe2 with FarbAngle.
                        If booAktiveBelegung = True Then
                            ' Read only when this row's match set booAktiveBelegung, and that path
                            ' always assigns boTischRot_Violett just before, so a value from an
                            ' earlier row is never used here.
                            If boTischRot_Violett = True Then
                                'Bei belegtem Tisch rote Komplettfarbe
                                'und Buttonname wird Name des neuen Gastes/der neuen Reservierung
                                If boTischExklusiv = True Then
                                    'Exklusiver Tisch bekommt eine magenta-Färbung
                                    Dim Tisch_belegt As New OvalButton(Color.Magenta, Color.Magenta, FarbAngle, lngButtonBreite, lngButtonHoehe, 1, 0)
                                    ' The constructor receives the size as well, and SetBounds
                                    ' places the control at the scaled position with that same
                                    ' size.
                                    Tisch_belegt.SetBounds(lngTischpositionx, lngTischpositiony, lngButtonBreite, lngButtonHoehe)
                                    ' Label rule repeated in every branch, shown for description
                                    ' 12 and room 104. Without a room the label is "12". With the
                                    ' name "keindsvorhanden" it is "12/XX 104 -". Otherwise it is
                                    ' "12/ZI 104 -", or "12/SG 104 -" for a regular guest,
                                    ' followed by a line break and the guest name.
                                    If booDatenTischFuerZimmerVorhanden = False Then
                                        Tisch_belegt.text = strTischBez
                                    Else
                                        If strNameZiBelegt = "keindsvorhanden" Then
                                            Tisch_belegt.text = strTischBez & "/XX " & lngTischzimmerNr & " -"
                                        Else
                                            ' Zimmernr_istStammgast is queried only when a real
                                            ' name was found; only the prefix changes between /ZI
                                            ' and /SG, and the room number and name line stay.
                                            If Zimmernr_istStammgast(lngTischzimmerNr) = False Then
                                                Tisch_belegt.text = strTischBez & "/ZI " & lngTischzimmerNr & " -" & Environment.NewLine & "" & strNameZiBelegt & ""
                                            Else
                                                'Button-Text ohne Zimmerbezeichnung bei Stamgästen
                                                Tisch_belegt.text = strTischBez & "/SG " & lngTischzimmerNr & " -" & Environment.NewLine & "" & strNameZiBelegt & ""
                                            End If
                                        End If
                                    End If
                                    'eintragen, welcher Tisch es ist
                                    Tisch_belegt.Tag = strTischTag
                                    ' Name equals Tag, so the control can be found under the table
                                    ' tag in the panel's control collection.
                                    Tisch_belegt.Name = strTischTag
                                    ' Occupied tables always get black text, ignoring the stored
                                    ' Schriftfarbe that free tables keep.
                                    Tisch_belegt.ForeColor = Color.Black
                                    Tisch_belegt.Font = New Font("" & strSchriftart & "", sngSchriftgroesse, FontStyle.Regular)
                                    If blnDeaktivated = True Then
                                        Tisch_belegt.Enabled = False
                                    Else
                                        Tisch_belegt.Enabled = True
                                    End If
                                    ' The branch adds only its OvalButton; this row's
                                    ' Template_Button is not placed on the panel.
                                    pnLayout.Controls.Add(Tisch_belegt)
                                Else
                                    ' Red variant: the same steps as the magenta block, differing
                                    ' only in the colour passed to the constructor.
                                    Dim Tisch_belegt As New OvalButton(Color.Red, Color.Red, FarbAngle, lngButtonBreite, lngButtonHoehe, 1, 0)
                                    Tisch_belegt.SetBounds(lngTischpositionx, lngTischpositiony, lngButtonBreite, lngButtonHoehe)
                                    If booDatenTischFuerZimmerVorhanden = False Then
                                        Tisch_belegt.text = strTischBez
                                    Else
                                        If strNameZiBelegt = "keindsvorhanden" Then
                                            Tisch_belegt.text = strTischBez & "/XX " & lngTischzimmerNr & " -"
                                        Else
                                            If Zimmernr_istStammgast(lngTischzimmerNr) = False Then
                                                Tisch_belegt.text = strTischBez & "/ZI " & lngTischzimmerNr & " -" & Environment.NewLine & "" & strNameZiBelegt & ""
                                            Else
                                                'Button-Text ohne Zimmerbezeichnung bei Stamgästen
                                                Tisch_belegt.text = strTischBez & "/SG " & lngTischzimmerNr & " -" & Environment.NewLine & "" & strNameZiBelegt & ""
                                            End If
                                        End If
                                    End If
                                    'eintragen, welcher Tisch es ist
                                    Tisch_belegt.Tag = strTischTag
                                    Tisch_belegt.Name = strTischTag
                                    Tisch_belegt.ForeColor = Color.Black
                                    Tisch_belegt.Font = New Font("" & strSchriftart & "", sngSchriftgroesse, FontStyle.Regular)
                                    If blnDeaktivated = True Then
                                        Tisch_belegt.Enabled = False
                                    Else
                                        Tisch_belegt.Enabled = True
                                    End If
                                    pnLayout.Controls.Add(Tisch_belegt)
                                End If
                            Else
                                'Andere Botschaft belegt
                                Dim Tisch_belegt As New OvalButton(Farbe_fremdbelegt, Farbe_fremdbelegt, FarbAngle, lngButtonBreite, lngButtonHoehe, 1, 0)
                                Tisch_belegt.SetBounds(lngTischpositionx, lngTischpositiony, lngButtonBreite, lngButtonHoehe)
                                If booDatenTischFuerZimmerVorhanden = False Then
                                    Tisch_belegt.text = strTischBez
                                Else
                                    If strNameZiBelegt = "keindsvorhanden" Then
                                        Tisch_belegt.text = strTischBez & "/XX " & lngTischzimmerNr & " -"
                                    Else
                                        If Zimmernr_istStammgast(lngTischzimmerNr) = False Then
                                            Tisch_belegt.text = strTischBez & "/ZI " & lngTischzimmerNr & " -" & Environment.NewLine & "" & strNameZiBelegt & ""
                                        Else
                                            'Button-Text ohne Zimmerbezeichnung bei Stamgästen
                                            Tisch_belegt.text = strTischBez & "/SG " & lngTischzimmerNr & " -" & Environment.NewLine & "" & strNameZiBelegt & ""
                                        End If
                                    End If
                                End If
                                Tisch_belegt.Tag = strTischTag
                                Tisch_belegt.Name = strTischTag
                                Tisch_belegt.ForeColor = Color.Black
                                Tisch_belegt.Font = New Font("" & strSchriftart & "", sngSchriftgroesse, FontStyle.Regular)
                                If blnDeaktivated = True Then
                                    Tisch_belegt.Enabled = False
                                Else
                                    Tisch_belegt.Enabled = True
                                End If
                                pnLayout.Controls.Add(Tisch_belegt)
                            End If

                        Else
                            ' Free round table: the two stored colours form the gradient, and the
                            ' stored Schriftfarbe is kept instead of black.
                            Dim Tisch_belegt As New OvalButton(Color.FromArgb(lngTischColor), Color.FromArgb(lngTischColor2), FarbAngle, lngButtonBreite, lngButtonHoehe, 1, 0)
                            Tisch_belegt.SetBounds(lngTischpositionx, lngTischpositiony, lngButtonBreite, lngButtonHoehe)
                            If booDatenTischFuerZimmerVorhanden = False Then
                                Tisch_belegt.text = strTischBez
                            Else
                                If strNameZiBelegt = "keindsvorhanden" Then
                                    Tisch_belegt.text = strTischBez & "/XX " & lngTischzimmerNr & " -"
                                Else
                                    If Zimmernr_istStammgast(lngTischzimmerNr) = False Then
                                        Tisch_belegt.text = strTischBez & "/ZI " & lngTischzimmerNr & " -" & Environment.NewLine & "" & strNameZiBelegt & ""
                                    Else
                                        'Button-Text ohne Zimmerbezeichnung bei Stamgästen
                                        Tisch_belegt.text = strTischBez & "/SG " & lngTischzimmerNr & " -" & Environment.NewLine & "" & strNameZiBelegt & ""
                                    End If
                                End If
                            End If
                            'eintragen, welcher Tisch es ist
                            Tisch_belegt.Tag = strTischTag
                            Tisch_belegt.Name = strTischTag
                            Tisch_belegt.ForeColor = Color.FromArgb(lngTischSchriftfarbe)
                            Tisch_belegt.Font = New Font("" & strSchriftart & "", sngSchriftgroesse, FontStyle.Regular)
                            If blnDeaktivated = True Then
                                Tisch_belegt.Enabled = False
                            Else
                                Tisch_belegt.Enabled = True
                            End If
                            pnLayout.Controls.Add(Tisch_belegt)
                        End If


                        ' One hidden sub-control per Tischkomma, labelled with multiples of ten: a
                        ' count of three gives ,10 ,20 ,30.
                        For lngKom = 0 To lngTischKommata - 1
                            'Kommata berechnen
                            intTeilWert = (lngKom + 1) * 10

                            ' The constructor receives TischTeilungWidth as its second size, yet
                            ' SetBounds below gives the sub-control the full table size.
                            Dim Komma As New OvalButton(Color.FromArgb(lngTischColor), Color.FromArgb(lngTischColor2), FarbAngle, lngButtonBreite, TischTeilungWidth, 1, 0)
                            ' The horizontal offset starts past lngButtonHoehe and grows by
                            ' TischTeilungWidth plus 2 per step: x 100, height 60 and
                            ' TischTeilungWidth 20 give 162 for the first sub-control and 184 for
                            ' the second.
                            Komma.SetBounds(lngTischpositionx + lngButtonHoehe + ((TischTeilungWidth * lngKom) + ((lngKom + 1) * 2)), lngTischpositiony, lngButtonBreite, lngButtonHoehe)
                            Komma.text = "," & intTeilWert & ""
                            ' Tag and Name become the table tag plus the suffix (tag A1 gives
                            ' A1,20), which sets them apart from the main control, whose tag has
                            ' no suffix.
                            Komma.Tag = strTischTag & "," & intTeilWert & ""
                            Komma.Name = strTischTag & "," & intTeilWert & ""
                            Komma.ForeColor = Color.FromArgb(lngTischSchriftfarbe)
                            Komma.Font = New Font("" & strSchriftart & "", sngSchriftgroesse, FontStyle.Regular)

                            If blnDeaktivated = True Then
                                Komma.Enabled = False
                            Else
                                Komma.Enabled = True
                            End If
                            ' Sub-controls start hidden; nothing in this method makes them
                            ' visible.
                            Komma.Visible = False
                            pnLayout.Controls.Add(Komma)
                            ' Called after each sub-control is added, so it runs once per
                            ' sub-control and each time sees the ones added so far; True is passed
                            ' for OvalButton sub-controls and False in the plain-button branch.
                            Kommatische_verschieben(pnLayout, strTischTag, True)
                        Next
                    Else
                        ' TischButton = 1 selects a standard Button. This is the only branch that
                        ' attaches mouse handlers, so the OvalButtons built in this method get
                        ' none.
                        If lngTischButton = 1 Then
                            ' The plain button keeps the default size from the X and Y factors,
                            ' unlike the round and rotated branches, which swap them.
                            Template_Button.SetBounds(lngTischpositionx, lngTischpositiony, lngButtonBreite, lngButtonHoehe)
                            If booDatenTischFuerZimmerVorhanden = False Then
                                Template_Button.Text = strTischBez
                            Else
                                If strNameZiBelegt = "keindsvorhanden" Then
                                    Template_Button.Text = strTischBez & "/XX " & lngTischzimmerNr & " -"
                                Else
                                    If Zimmernr_istStammgast(lngTischzimmerNr) = False Then
                                        Template_Button.Text = strTischBez & "/ZI " & lngTischzimmerNr & " -" & Environment.NewLine & "" & strNameZiBelegt & ""
                                    Else
                                        'Button-Text ohne Zimmerbezeichnung bei Stamgästen
                                        Template_Button.Text = strTischBez & "/SG " & lngTischzimmerNr & " -" & Environment.NewLine & "" & strNameZiBelegt & ""
                                    End If
                                End If
                            End If
                            Template_Button.Tag = strTischTag
                            Template_Button.Name = strTischTag
                            ' Replaced with black below when the table is occupied.
                            Template_Button.ForeColor = Color.FromArgb(lngTischSchriftfarbe)
                            Template_Button.Font = New Font("" & strSchriftart & "", sngSchriftgroesse, FontStyle.Regular)
                            ' Same colour rules as the oval branches, but a plain Button has a
                            ' single BackColor, so a free table shows TischFarbe only and
                            ' TischFarbe2 is not used.
                            If booAktiveBelegung = True Then
                                If boTischRot_Violett = True Then
                                    'Bei belegtem Tisch rote Komplettfarbe
                                    If boTischExklusiv = True Then
                                        'Exklusiver Tisch bekommt eine magenta-Färbung
                                        Template_Button.BackColor = Color.Magenta
                                    Else
                                        Template_Button.BackColor = Color.Red
                                    End If
                                Else
                                    'Andere Botschaft belegt
                                    Template_Button.BackColor = Farbe_fremdbelegt
                                End If
                                'Farbige Schrift
                                Template_Button.ForeColor = Color.Black
                            Else
                                Template_Button.BackColor = Color.FromArgb(lngTischColor)
                            End If

                            If blnDeaktivated = True Then
                                Template_Button.Enabled = False
                            Else
                                Template_Button.Enabled = True
                            End If

                            ' The three shared mouse handlers are attached before the control is
                            ' added to the panel.
                            AddHandler Template_Button.MouseUp, AddressOf Button_MouseUp
                            AddHandler Template_Button.MouseMove, AddressOf Button_MouseMove
                            AddHandler Template_Button.MouseDown, AddressOf Button_MouseDown

                            ' Added before its sub-controls, so the main button is already on the
                            ' panel when Kommatische_verschieben first runs for this table.
                            pnLayout.Controls.Add(Template_Button)

                            For lngKom = 0 To lngTischKommata - 1
                                'Kommata berechnen
                                Dim Komma As New Button
                                intTeilWert = (lngKom + 1) * 10
                                ' lngTeilungWidth is the width minus TischTeilungWidth, so the
                                ' SetBounds width below (lngButtonBreite - lngTeilungWidth) equals
                                ' TischTeilungWidth. Width 80 and TischTeilungWidth 20 give 60 and
                                ' a sub-control 20 wide. Sub-controls sit right of the table, 2
                                ' pixels apart: x 100 gives 182, then 204.
                                lngTeilungWidth = lngButtonBreite - TischTeilungWidth

                                'Kommata verschieben
                                Komma.SetBounds(lngTischpositionx + lngButtonBreite + 2 * (lngKom + 1) + lngKom * TischTeilungWidth, lngTischpositiony, lngButtonBreite - lngTeilungWidth, lngButtonHoehe)

                                Komma.Text = "," & intTeilWert & ""
                                Komma.Tag = strTischTag & "," & intTeilWert & ""
                                Komma.Name = strTischTag & "," & intTeilWert & ""
                                Komma.ForeColor = Color.FromArgb(lngTischSchriftfarbe)
                                Komma.Font = New Font("" & strSchriftart & "", sngSchriftgroesse, FontStyle.Regular)
                                ' Sub-controls always use the free colour TischFarbe, even when
                                ' the main table is shown as occupied.
                                Komma.BackColor = Color.FromArgb(lngTischColor)
                                If blnDeaktivated = True Then
                                    Komma.Enabled = False
                                Else
                                    Komma.Enabled = True
                                End If


                                ' Sub-controls get the same three handlers as the main plain
                                ' button.
                                AddHandler Komma.MouseUp, AddressOf Button_MouseUp
                                AddHandler Komma.MouseMove, AddressOf Button_MouseMove
                                AddHandler Komma.MouseDown, AddressOf Button_MouseDown

                                Komma.Visible = False
                                pnLayout.Controls.Add(Komma)
                                Kommatische_verschieben(pnLayout, strTischTag, False)
                            Next
                        Else

                            ' Rotated-table branch (neither round nor TischButton): the size again
                            ' uses swapped factors, as in the round branch.
                            lngButtonBreite = CInt(CInt(cRow("SizeW")) * FaktorAufloesungY)
                            lngButtonHoehe = CInt(CInt(cRow("SizeH")) * FaktorAufloesungX)
                            'rotWinkel in Unterroutine Buttonrotiert_eintragen nötig

                            clsRotieren.rotWinkel = intTischWinkel

                            ' Only a non-zero Winkel registers the table for rotation.
                            If Not intTischWinkel = 0 Then
                                ' Both paths make the same call with the current flag: the first
                                ' rotated table of a build passes False and every later one passes
                                ' True. The flag then stays True for the cleanup at the start of
                                ' the next build.
                                If Not Buttonrotiert_eingetragen Then
                                    Buttonrotiert_eintragen(Buttonrotiert_eingetragen, strTischTag)
                                    Buttonrotiert_eingetragen = True
                                Else
                                    Buttonrotiert_eintragen(Buttonrotiert_eingetragen, strTischTag)
                                End If
                            End If

                            If booAktiveBelegung = True Then
                                If boTischRot_Violett = True Then

                                    'Bei belegtem Tisch rote Komplettfarbe
                                    'und Buttonname wird Name des neuen Gastes/der neuen Reservierung
                                    If boTischExklusiv = True Then
                                        'Exklusiver Tisch bekommt eine magenta-Färbung
                                        Dim Tisch_belegt As New OvalButton(Color.Magenta, Color.Magenta, FarbAngle, lngButtonBreite, lngButtonHoehe, 0, 0)
                                        ' Angles above 90 move x left by clsRotieren.ErsterWert;
                                        ' 90 and below, including negative angles, keep the scaled
                                        ' x. Buttonrotiert_eintragen has always run for this table
                                        ' before ErsterWert is read here, because angle 0 never
                                        ' reaches the shift.
                                        If clsRotieren.rotWinkel > 90 Then
                                            Tisch_belegt.SetBounds(lngTischpositionx - clsRotieren.ErsterWert, lngTischpositiony, lngButtonBreite, lngButtonHoehe)
                                        Else
                                            Tisch_belegt.SetBounds(lngTischpositionx, lngTischpositiony, lngButtonBreite, lngButtonHoehe)
                                        End If
                                        If booDatenTischFuerZimmerVorhanden = False Then
                                            Tisch_belegt.text = strTischBez
                                        Else
                                            If strNameZiBelegt = "keindsvorhanden" Then
                                                Tisch_belegt.text = strTischBez & "/XX " & lngTischzimmerNr & " -"
                                            Else
                                                If Zimmernr_istStammgast(lngTischzimmerNr) = False Then
                                                    Tisch_belegt.text = strTischBez & "/ZI " & lngTischzimmerNr & " -" & Environment.NewLine & "" & strNameZiBelegt & ""
                                                Else
                                                    'Button-Text ohne Zimmerbezeichnung bei Stamgästen
                                                    Tisch_belegt.text = strTischBez & "/SG " & lngTischzimmerNr & " -" & Environment.NewLine & "" & strNameZiBelegt & ""
                                                End If
                                            End If
                                        End If
                                        'eintragen, welcher Tisch es ist
                                        Tisch_belegt.Tag = strTischTag
                                        Tisch_belegt.Name = strTischTag
                                        Tisch_belegt.ForeColor = Color.Black
                                        Tisch_belegt.Font = New Font("" & strSchriftart & "", sngSchriftgroesse, FontStyle.Regular)

                                        If blnDeaktivated = True Then
                                            Tisch_belegt.Enabled = False
                                        Else
                                            Tisch_belegt.Enabled = True
                                        End If

                                        pnLayout.Controls.Add(Tisch_belegt)
                                    Else
                                        ' Red variant of the rotated occupied table; apart from
                                        ' the colour it mirrors the magenta block, including the
                                        ' angle shift.
                                        Dim Tisch_belegt As New OvalButton(Color.Red, Color.Red, FarbAngle, lngButtonBreite, lngButtonHoehe, 0, 0)
                                        If clsRotieren.rotWinkel > 90 Then
                                            Tisch_belegt.SetBounds(lngTischpositionx - clsRotieren.ErsterWert, lngTischpositiony, lngButtonBreite, lngButtonHoehe)
                                        Else
                                            Tisch_belegt.SetBounds(lngTischpositionx, lngTischpositiony, lngButtonBreite, lngButtonHoehe)
                                        End If
                                        If booDatenTischFuerZimmerVorhanden = False Then
                                            Tisch_belegt.text = strTischBez
                                        Else
                                            If strNameZiBelegt = "keindsvorhanden" Then
                                                Tisch_belegt.text = strTischBez & "/XX " & lngTischzimmerNr & " -"
                                            Else
                                                If Zimmernr_istStammgast(lngTischzimmerNr) = False Then
                                                    Tisch_belegt.text = strTischBez & "/ZI " & lngTischzimmerNr & " -" & Environment.NewLine & "" & strNameZiBelegt & ""
                                                Else
                                                    'Button-Text ohne Zimmerbezeichnung bei Stamgästen
                                                    Tisch_belegt.text = strTischBez & "/SG " & lngTischzimmerNr & " -" & Environment.NewLine & "" & strNameZiBelegt & ""
                                                End If
                                            End If
                                        End If
                                        'eintragen, welcher Tisch es ist
                                        Tisch_belegt.Tag = strTischTag
                                        Tisch_belegt.Name = strTischTag
                                        Tisch_belegt.ForeColor = Color.Black
                                        Tisch_belegt.Font = New Font("" & strSchriftart & "", sngSchriftgroesse, FontStyle.Regular)

                                        If blnDeaktivated = True Then
                                            Tisch_belegt.Enabled = False
                                        Else
                                            Tisch_belegt.Enabled = True
                                        End If

                                        pnLayout.Controls.Add(Tisch_belegt)
                                    End If
                                Else
                                    'Andere Botschaft belegt
                                    Dim Tisch_belegt As New OvalButton(Farbe_fremdbelegt, Farbe_fremdbelegt, FarbAngle, lngButtonBreite, lngButtonHoehe, 0, 0)
                                    If clsRotieren.rotWinkel > 90 Then
                                        Tisch_belegt.SetBounds(lngTischpositionx - clsRotieren.ErsterWert, lngTischpositiony, lngButtonBreite, lngButtonHoehe)
                                    Else
                                        Tisch_belegt.SetBounds(lngTischpositionx, lngTischpositiony, lngButtonBreite, lngButtonHoehe)
                                    End If
                                    If booDatenTischFuerZimmerVorhanden = False Then
                                        Tisch_belegt.text = strTischBez
                                    Else
                                        If strNameZiBelegt = "keindsvorhanden" Then
                                            Tisch_belegt.text = strTischBez & "/XX " & lngTischzimmerNr & " -"
                                        Else
                                            If Zimmernr_istStammgast(lngTischzimmerNr) = False Then
                                                Tisch_belegt.text = strTischBez & "/ZI " & lngTischzimmerNr & " -" & Environment.NewLine & "" & strNameZiBelegt & ""
                                            Else
                                                'Button-Text ohne Zimmerbezeichnung bei Stamgästen
                                                Tisch_belegt.text = strTischBez & "/SG " & lngTischzimmerNr & " -" & Environment.NewLine & "" & strNameZiBelegt & ""
                                            End If
                                        End If
                                    End If
                                    'eintragen, welcher Tisch es ist
                                    Tisch_belegt.Tag = strTischTag
                                    Tisch_belegt.Name = strTischTag
                                    Tisch_belegt.ForeColor = Color.Black
                                    Tisch_belegt.Font = New Font("" & strSchriftart & "", sngSchriftgroesse, FontStyle.Regular)
                                    If blnDeaktivated = True Then
                                        Tisch_belegt.Enabled = False
                                    Else
                                        Tisch_belegt.Enabled = True
                                    End If

                                    pnLayout.Controls.Add(Tisch_belegt)
                                End If
                            Else
                                ' Free rotated table: the stored gradient colours and the stored
                                ' Schriftfarbe, with the same angle shift.
                                Dim Tisch_belegt As New OvalButton(Color.FromArgb(lngTischColor), Color.FromArgb(lngTischColor2), FarbAngle, lngButtonBreite, lngButtonHoehe, 0, 0)
                                If clsRotieren.rotWinkel > 90 Then
                                    Tisch_belegt.SetBounds(lngTischpositionx - clsRotieren.ErsterWert, lngTischpositiony, lngButtonBreite, lngButtonHoehe)
                                Else
                                    Tisch_belegt.SetBounds(lngTischpositionx, lngTischpositiony, lngButtonBreite, lngButtonHoehe)
                                End If
                                If booDatenTischFuerZimmerVorhanden = False Then
                                    Tisch_belegt.text = strTischBez
                                Else
                                    If strNameZiBelegt = "keindsvorhanden" Then
                                        Tisch_belegt.text = strTischBez & "/XX " & lngTischzimmerNr & " -"
                                    Else
                                        If Zimmernr_istStammgast(lngTischzimmerNr) = False Then
                                            Tisch_belegt.text = strTischBez & "/ZI " & lngTischzimmerNr & " -" & Environment.NewLine & "" & strNameZiBelegt & ""
                                        Else
                                            'Button-Text ohne Zimmerbezeichnung bei Stamgästen
                                            Tisch_belegt.text = strTischBez & "/SG " & lngTischzimmerNr & " -" & Environment.NewLine & "" & strNameZiBelegt & ""
                                        End If
                                    End If
                                End If
                                'eintragen, welcher Tisch es ist
                                Tisch_belegt.Tag = strTischTag
                                Tisch_belegt.Name = strTischTag
                                Tisch_belegt.ForeColor = Color.FromArgb(lngTischSchriftfarbe)
                                Tisch_belegt.Font = New Font("" & strSchriftart & "", sngSchriftgroesse, FontStyle.Regular)
                                If blnDeaktivated = True Then
                                    Tisch_belegt.Enabled = False
                                Else
                                    Tisch_belegt.Enabled = True
                                End If

                                pnLayout.Controls.Add(Tisch_belegt)
                            End If

                            ' Comma sub-controls of this branch use the same offset formula as the
                            ' round branch whatever the angle; the angle only changes the size
                            ' passed to the constructor.
                            For lngKom = 0 To lngTischKommata - 1
                                'Kommata berechnen
                                intTeilWert = (lngKom + 1) * 10


                                ' At angle 0 the constructor receives the table width and
                                ' TischTeilungWidth, otherwise a TischTeilungWidth square;
                                ' SetBounds then applies the full table size in both cases.
                                If intTischWinkel = 0 Then
                                    Dim Komma As New OvalButton(Color.FromArgb(lngTischColor), Color.FromArgb(lngTischColor2), FarbAngle, lngButtonBreite, TischTeilungWidth, 0, 0)
                                    Komma.SetBounds(lngTischpositionx + lngButtonHoehe + ((TischTeilungWidth * lngKom) + ((lngKom + 1) * 2)), lngTischpositiony, lngButtonBreite, lngButtonHoehe)
                                    Komma.text = "," & intTeilWert & ""
                                    Komma.Tag = strTischTag & "," & intTeilWert & ""
                                    Komma.Name = strTischTag & "," & intTeilWert & ""
                                    Komma.ForeColor = Color.FromArgb(lngTischSchriftfarbe)
                                    Komma.Font = New Font("" & strSchriftart & "", sngSchriftgroesse, FontStyle.Regular)
                                    If blnDeaktivated = True Then
                                        Komma.Enabled = False
                                    Else
                                        Komma.Enabled = True
                                    End If

                                    Komma.Visible = False
                                    pnLayout.Controls.Add(Komma)
                                Else
                                    Dim Komma As New OvalButton(Color.FromArgb(lngTischColor), Color.FromArgb(lngTischColor2), FarbAngle, TischTeilungWidth, TischTeilungWidth, 0, 0)
                                    Komma.SetBounds(lngTischpositionx + lngButtonHoehe + ((TischTeilungWidth * lngKom) + ((lngKom + 1) * 2)), lngTischpositiony, lngButtonBreite, lngButtonHoehe)
                                    Komma.text = "," & intTeilWert & ""
                                    Komma.Tag = strTischTag & "," & intTeilWert & ""
                                    Komma.Name = strTischTag & "," & intTeilWert & ""
                                    Komma.ForeColor = Color.FromArgb(lngTischSchriftfarbe)
                                    Komma.Font = New Font("" & strSchriftart & "", sngSchriftgroesse, FontStyle.Regular)
                                    If blnDeaktivated = True Then
                                        Komma.Enabled = False
                                    Else
                                        Komma.Enabled = True
                                    End If
                                    Komma.Visible = False
                                    pnLayout.Controls.Add(Komma)
                                End If
                                ' As in the round branch, called once per added sub-control with
                                ' True.
                                Kommatische_verschieben(pnLayout, strTischTag, True)
                            Next
                        End If
                    End If
                End If
            End If
        Next
    End Sub

End Class
