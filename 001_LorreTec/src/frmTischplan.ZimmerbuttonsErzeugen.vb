' Builds the room panels of the table plan. Checked-in rooms come from eingecheckteZimmerDT, and
' regular guests come from StammgaesteDT when their Tischnummer divided by 100 matches no
' checked-in room; both are collected into parallel ArrayLists. The entries are split into panels
' of at most 49 buttons and placed two per row, starting at letterRaumbutton_Top. Before any panel
' is built, the existing rooms (rounded up to even) plus the new panels are held to 14 slots:
' regular-guest panels are dropped first, and if that is not enough, only the occupied-tables area
' is laid out. Each room button takes the first entry of the lists and then removes it, so the
' lists act as queues shared by all panels. Every exit path ends in belegteTische_Raumanlegen,
' which places the occupied-tables area below the last row.
Partial Public Class frmTischplan
    Inherits Form

    ''' <summary>
    ''' Writes the form fields Zimmerbutton_angelegt, AnzahlZimmer_gesamt and
    ''' AnzahlangelegterZimmer, refills alAktPanel with the new panels, and removes from
    ''' alBelegte_Tische each entry matched to a room button.
    ''' </summary>
    Private Sub Zimmerbuttons_erzeugen()
        Dim alleZimmerNr As New ArrayList
        Dim Buttonname As String = String.Empty
        Dim pnlzmGross As New Panel
        Dim ZimmerAnzahl As Integer
        Dim gefunden_Gastname As Boolean = False
        Dim All_Gaste_mit_Zimmerbelegung As New ArrayList
        Dim Gastname As String = String.Empty
        Dim Gastname2 As String = String.Empty
        Dim Raumanzahl_berechnet As Double
        Dim Raumanzahl_Text As String
        Dim Zimmerbezeichnung As String
        Dim zmNr As String
        Dim StammgastZimmer_exists As Boolean
        Dim GastGefunden As Boolean = False
        Dim vollstaendig_in_reservat As Boolean
        Dim Btnnr As Integer
        Dim Zimmer_im_Reservation_grafisch_aufgebaut As Boolean = False
        StammgastZimmer_exists = False
        Dim alleZimmerNr_ohne_ID As New ArrayList
        Dim alleGaesteBisDatum As New ArrayList
        Dim alleGaesteName2 As New ArrayList
        Dim GastInf As Boolean = False
        vollstaendig_in_reservat = False
        Dim BelegterTisch As New Button
        Dim Tischindex As Double = 0
        Dim Raumanzahl As Integer
        Dim AnzZimmer_ohne_ID As Integer
        Dim AnzZimmer As Integer
        Dim TischBtn As Button
        Dim SchriftFont As String
        Dim SchriftGroesse As Single
        Dim Reservat_is_violett As Boolean
        Dim Bemerkung As String
        Dim GastRow As DataRow
        Dim ZimNr As Double
        Dim zmnrVon As Double
        Dim zmnrBis As Double

        'Ermittlung der Anzahl der Zimmer
        Zimmerbutton_angelegt = False
        btnName.Visible = False
        Zimmer_im_Reservation_grafisch_aufgebaut = False
        StammgastZimmer_exists = False
        ' Cleared at the start and only set to the final panel count just before the panel loop.
        AnzahlZimmer_gesamt = 0
        ButtonDataset_erstellen(0, 8)
        ' belegteRaumLinie is the vertical layout cursor in unscaled units; it is multiplied by
        ' FaktorAufloesungY wherever a position is passed on.
        Dim belegteRaumLinie As Integer = letzterRaumbutton_Top
        Dim i As Integer
        Dim Raumanzahl_gerade As Integer
        Dim ZimButton As Button
        Dim z As Integer
        Dim GastText As String
        Dim ZimmerWert As Double
        Dim ZimmerPanelText As String
        Dim PanelZimmer As Panel
        Dim ZimmerButtonText As String
        Dim total_zimmer_belegte_Tische As Integer
        Dim zmNrohneID As String


        'Ermittlung aller Gäste mit Zimmerdaten, die noch nicht grafisch aufgebaut wurden
        '__________________________________________________________________________________
        If eingecheckteZimmerDT.Rows.Count = 0 Then
            Zimmer_im_Reservation_grafisch_aufgebaut = False

            If StammgaesteDT.Rows.Count = 0 Then
                StammgastZimmer_exists = False
                ' Placement rule used at every exit: with zero panels the occupied-tables area
                ' goes at the current line with False, with an odd count it shares the last panel
                ' row with True, and with an even count the line first moves down one room row.
                If AnzahlZimmer_gesamt = 0 Then
                    belegteTische_Raumanlegen(BelegterTisch, (belegteRaumLinie * FaktorAufloesungY), False)
                ElseIf AnzahlZimmer_gesamt Mod 2 <> 0 Then
                    belegteTische_Raumanlegen(BelegterTisch, (belegteRaumLinie * FaktorAufloesungY), True)
                Else
                    belegteRaumLinie = belegteRaumLinie + topDownRaum
                    belegteTische_Raumanlegen(BelegterTisch, (belegteRaumLinie * FaktorAufloesungY), False)
                End If

                Exit Sub
            Else
                StammgastZimmer_exists = True
            End If
        Else
            If Zimmer_grafisch_aufgebaut = True Then
                Zimmer_im_Reservation_grafisch_aufgebaut = True
            Else
                Zimmer_im_Reservation_grafisch_aufgebaut = False
            End If

            If StammgaesteDT.Rows.Count = 0 Then
                StammgastZimmer_exists = False
            Else
                StammgastZimmer_exists = True
            End If
        End If
        ' Room numbers and guest names are added in step, so index n of alleZimmerNr and
        ' All_Gaste_mit_Zimmerbelegung belong to the same table row; a null Gastname becomes an
        ' empty string.
        If Zimmer_im_Reservation_grafisch_aufgebaut = True Then
            For Each cRow In eingecheckteZimmerDT.Rows
                ZimNr = cRow("Zimmernummer")
                If IsDBNull(cRow("Gastname")) = True Then
                    Gastname = ""
                Else
                    Gastname = Trim(cRow("Gastname"))
                End If
                alleZimmerNr.Add(ZimNr)
                All_Gaste_mit_Zimmerbelegung.Add(Gastname)
            Next
            ZimNr = 0
            ZimmerAnzahl = alleZimmerNr.Count
            ' No checked-in rows means no panels at all, so only the occupied-tables area is
            ' placed and the sub returns.
            If ZimmerAnzahl = 0 Then
                If AnzahlZimmer_gesamt = 0 Then
                    belegteTische_Raumanlegen(BelegterTisch, (belegteRaumLinie * FaktorAufloesungY), False)
                ElseIf AnzahlZimmer_gesamt Mod 2 <> 0 Then
                    belegteTische_Raumanlegen(BelegterTisch, (belegteRaumLinie * FaktorAufloesungY), True)
                Else
                    belegteRaumLinie = belegteRaumLinie + topDownRaum
                    belegteTische_Raumanlegen(BelegterTisch, (belegteRaumLinie * FaktorAufloesungY), False)
                End If
                Exit Sub
            End If
            ' The panel count is ZimmerAnzahl/49 rounded up, computed through the text of the
            ' quotient: 60 rooms give 1.2244898, the part before the separator is 1, plus one
            ' gives 2; 98 rooms give exactly 2 with no separator and stay 2.
            Raumanzahl_berechnet = CSng(ZimmerAnzahl / 49)
            Raumanzahl_Text = Raumanzahl_berechnet
            ' The Double-to-String conversion follows the current culture, so Kultur_Schweiz
            ' decides whether a point or a comma is searched as the decimal separator.
            If Kultur_Schweiz Then
                If Raumanzahl_Text.IndexOf(".") = -1 Then
                    AnzZimmer = Raumanzahl_Text
                Else
                    AnzZimmer = Raumanzahl_Text.Substring(0, Raumanzahl_Text.IndexOf("."))
                    AnzZimmer += 1
                End If
            Else
                If Raumanzahl_Text.IndexOf(",") = -1 Then
                    AnzZimmer = Raumanzahl_Text
                Else
                    AnzZimmer = Raumanzahl_Text.Substring(0, Raumanzahl_Text.IndexOf(","))
                    AnzZimmer += 1
                End If
            End If
        Else
            AnzZimmer = 0
        End If

        ' Regular-guest panels are only built when Stammgast_grafisch_aufgebaut is set, even if
        ' StammgaesteDT has rows.
        If Stammgast_grafisch_aufgebaut = False Then
            StammgastZimmer_exists = False
        End If

        If StammgastZimmer_exists = True Then
            For Each cRow In StammgaesteDT.Rows
                ' Tischnummer is divided by 100 to give a room-like number: 1205 becomes 12.05.
                ZimNr = cRow("Tischnummer")
                ZimNr /= 100
                If IsDBNull(cRow("Gastname")) = True Then
                    Gastname = ""
                Else
                    Gastname = Trim(cRow("Gastname"))
                End If

                If IsDBNull(cRow("Gastname2")) = True Then
                    Gastname2 = ""
                Else
                    Gastname2 = Trim(cRow("Gastname2"))
                End If

                GastGefunden = False

                ' A regular guest whose derived number equals a checked-in room number is skipped,
                ' so no room appears twice; the comparison is exact on Double values.
                For i = 0 To alleZimmerNr.Count - 1
                    If CDbl(alleZimmerNr(i)) = ZimNr Then
                        GastGefunden = True
                        Exit For
                    End If
                Next

                If GastGefunden = False Then
                    ' These three lists are filled in step and consumed in step later, one entry
                    ' per button.
                    alleZimmerNr_ohne_ID.Add(ZimNr)
                    alleGaesteBisDatum.Add(Gastname)
                    alleGaesteName2.Add(Gastname2)
                End If
            Next
            ZimNr = 0
            ZimmerAnzahl = alleZimmerNr_ohne_ID.Count
            ' An empty list also gives 0 through the division below, so AnzZimmer_ohne_ID ends at
            ' 0 either way.
            If ZimmerAnzahl = 0 Then
                AnzZimmer_ohne_ID = 0
            End If

            Raumanzahl_berechnet = CSng(ZimmerAnzahl / 49)
            Raumanzahl_Text = Raumanzahl_berechnet
            If Kultur_Schweiz Then
                If Raumanzahl_Text.IndexOf(".") = -1 Then
                    AnzZimmer_ohne_ID = Raumanzahl_Text
                Else
                    AnzZimmer_ohne_ID = Raumanzahl_Text.Substring(0, Raumanzahl_Text.IndexOf("."))
                    AnzZimmer_ohne_ID += 1
                End If
            Else
                If Raumanzahl_Text.IndexOf(",") = -1 Then
                    AnzZimmer_ohne_ID = Raumanzahl_Text
                Else
                    AnzZimmer_ohne_ID = Raumanzahl_Text.Substring(0, Raumanzahl_Text.IndexOf(","))
                    AnzZimmer_ohne_ID += 1
                End If
            End If
        Else
            AnzZimmer_ohne_ID = 0
        End If

        ' Old panels are removed and alAktPanel is emptied before new ones are added, and the
        ' layout cursor goes back to the top row.
        Panel_loeschen()
        alAktPanel.Clear()
        belegteRaumLinie = letzterRaumbutton_Top
        ' Total panels needed: checked-in panels plus regular-guest panels, each rounded up per 49
        ' entries.
        AnzahlangelegterZimmer = AnzZimmer + AnzZimmer_ohne_ID


        ButtonDataset_erstellen(0, 4)
        Raumanzahl = dtRaumAuslesen.Rows.Count
        ' With no rooms present, the panels start 3 scaled units lower.
        If Raumanzahl = 0 Then
            belegteRaumLinie = letzterRaumbutton_Top + CInt(3 * FaktorAufloesungY)
        End If
        ' Without rooms the 14-slot limit applies to the panels alone. If the checked-in panels
        ' fit, the regular-guest panels are dropped. If they do not, the regular-guest panels are
        ' kept on their own as long as they fit; otherwise only the occupied-tables area is
        ' placed.
        If Raumanzahl = 0 Then
            If AnzahlangelegterZimmer > 14 Then
                If AnzZimmer > 14 Then

                    If AnzZimmer_ohne_ID > 14 Then
                        If AnzahlZimmer_gesamt = 0 Then
                            belegteTische_Raumanlegen(BelegterTisch, (belegteRaumLinie * FaktorAufloesungY), False)
                        ElseIf AnzahlZimmer_gesamt Mod 2 <> 0 Then
                            belegteTische_Raumanlegen(BelegterTisch, (belegteRaumLinie * FaktorAufloesungY), True)
                        Else
                            belegteRaumLinie = belegteRaumLinie + topDownRaum
                            belegteTische_Raumanlegen(BelegterTisch, (belegteRaumLinie * FaktorAufloesungY), False)
                        End If
                        Exit Sub
                    Else
                        Zimmer_im_Reservation_grafisch_aufgebaut = False
                        StammgastZimmer_exists = True
                        AnzahlangelegterZimmer = AnzZimmer_ohne_ID
                    End If
                Else
                    Zimmer_im_Reservation_grafisch_aufgebaut = True
                    StammgastZimmer_exists = False
                    AnzahlangelegterZimmer = AnzahlangelegterZimmer - AnzZimmer_ohne_ID
                End If
            End If

        Else
            ' Rooms sit two per row, so an odd count is rounded up: 3 rooms take 4 slots. With 4
            ' slots, 8 checked-in and 4 regular-guest panels give 16, which is over 14; without
            ' the 4 regular ones it is 12, so only those are dropped.
            Raumanzahl_gerade = Raumanzahl
            If Raumanzahl_gerade Mod 2 <> 0 Then
                Raumanzahl_gerade = Raumanzahl_gerade + 1
            End If
            If Raumanzahl_gerade + AnzahlangelegterZimmer > 14 Then
                If Zimmer_im_Reservation_grafisch_aufgebaut = True Then
                    If Raumanzahl_gerade + AnzahlangelegterZimmer - AnzZimmer_ohne_ID > 14 Then
                        If AnzahlZimmer_gesamt = 0 Then
                            belegteTische_Raumanlegen(BelegterTisch, (belegteRaumLinie * FaktorAufloesungY), False)
                        ElseIf AnzahlZimmer_gesamt Mod 2 <> 0 Then
                            belegteTische_Raumanlegen(BelegterTisch, (belegteRaumLinie * FaktorAufloesungY), True)
                        Else
                            belegteRaumLinie = belegteRaumLinie + topDownRaum
                            belegteTische_Raumanlegen(BelegterTisch, (belegteRaumLinie * FaktorAufloesungY), False)
                        End If
                        Exit Sub
                    Else
                        StammgastZimmer_exists = False
                        AnzahlangelegterZimmer = AnzahlangelegterZimmer - AnzZimmer_ohne_ID
                    End If
                Else
                    ' Without checked-in panels there is nothing to drop, so going over the limit
                    ' ends the sub after placing the occupied-tables area.
                    If AnzahlZimmer_gesamt = 0 Then
                        belegteTische_Raumanlegen(BelegterTisch, (belegteRaumLinie * FaktorAufloesungY), False)
                    ElseIf AnzahlZimmer_gesamt Mod 2 <> 0 Then
                        belegteTische_Raumanlegen(BelegterTisch, (belegteRaumLinie * FaktorAufloesungY), True)
                    Else
                        belegteRaumLinie = belegteRaumLinie + topDownRaum
                        belegteTische_Raumanlegen(BelegterTisch, (belegteRaumLinie * FaktorAufloesungY), False)
                    End If
                    Exit Sub
                End If
            End If
        End If
        Zimmerbutton_angelegt = True


        ' From here AnzahlZimmer_gesamt holds the number of panels actually built, and the final
        ' placement of the occupied-tables area depends on it.
        AnzahlZimmer_gesamt = AnzahlangelegterZimmer
        If AnzahlZimmer_gesamt = 0 Then
            Zimmerbutton_angelegt = False
        End If

        For Btnnr = 1 To AnzahlZimmer_gesamt
            PanelZimmer = New Panel
            ZimButton = New Button
            z = 0
            total_zimmer_belegte_Tische = 0
            gefunden_Gastname = False
            Zimmerbezeichnung = ""
            zmNr = ""
            ' Checked-in panels come first, numbered 1 to AnzZimmer. Once Btnnr passes AnzZimmer,
            ' the flag is cleared, so this panel and every later one is filled from the
            ' regular-guest lists.
            If Zimmer_im_Reservation_grafisch_aufgebaut Then
                If Btnnr > AnzZimmer Then
                    ZimmerAnzahl = alleZimmerNr_ohne_ID.Count
                    ' Only the first 49 entries still in the list describe this panel, because
                    ' entries used by earlier panels were removed when their buttons were filled.
                    ' Zimmerbezeichnung keeps the first guest name and zmNr the last.
                    If ZimmerAnzahl < 50 Then
                        For Each GastText In alleGaesteBisDatum
                            If gefunden_Gastname = False Then
                                Zimmerbezeichnung = GastText
                                gefunden_Gastname = True
                            End If
                            zmNr = GastText
                        Next
                    Else
                        For Each GastText In alleGaesteBisDatum
                            If z = 49 Then
                                Exit For
                            End If
                            If gefunden_Gastname = False Then
                                Zimmerbezeichnung = GastText
                                gefunden_Gastname = True
                            End If
                            zmNr = GastText
                            z = z + 1
                        Next
                    End If
                    zmnrVon = 0
                    zmnrBis = 0
                    Zimmer_im_Reservation_grafisch_aufgebaut = False
                Else
                    ' zmnrVon becomes the first room number and zmnrBis the last of up to 49
                    ' remaining entries, for example 101 and 149.
                    ZimmerAnzahl = alleZimmerNr.Count
                    If ZimmerAnzahl < 50 Then
                        For Each ZimmerWert In alleZimmerNr
                            If gefunden_Gastname = False Then
                                zmnrVon = ZimmerWert
                                gefunden_Gastname = True
                            End If
                            zmnrBis = ZimmerWert
                        Next
                    Else
                        For Each ZimmerWert In alleZimmerNr
                            If z = 49 Then
                                Exit For
                            End If
                            If gefunden_Gastname = False Then
                                zmnrVon = ZimmerWert
                                gefunden_Gastname = True
                            End If
                            zmnrBis = ZimmerWert
                            z = z + 1
                        Next
                    End If
                End If
            Else
                ZimmerAnzahl = alleZimmerNr_ohne_ID.Count
                If ZimmerAnzahl < 50 Then


                    For Each GastText In alleGaesteBisDatum
                        If gefunden_Gastname = False Then
                            Zimmerbezeichnung = GastText
                            gefunden_Gastname = True
                        End If
                        zmNr = GastText
                    Next
                Else


                    For Each GastText In alleGaesteBisDatum
                        If z = 49 Then
                            Exit For
                        End If
                        If gefunden_Gastname = False Then
                            Zimmerbezeichnung = GastText
                            gefunden_Gastname = True
                        End If
                        zmNr = GastText
                        z = z + 1
                    Next
                End If
                zmnrVon = 0
                zmnrBis = 0
                Zimmer_im_Reservation_grafisch_aufgebaut = False
            End If

            ' Names are numbered per panel, giving pnlZ1/zimZ1, pnlZ2/zimZ2 and so on.
            ZimmerPanelText = "pnlZ" & Btnnr & ""
            ZimmerButtonText = "zimZ" & Btnnr & ""

            Panel_anlegen(PanelZimmer, ZimmerPanelText)
            pnlzmGross = PanelZimmer
            alAktPanel.Add(pnlzmGross)

            ' Only the initials are kept as the label range: guests Adler through Meier give A and
            ' M. If either name is empty, both are cleared.
            If Zimmerbezeichnung <> "" And zmNr <> "" Then
                Zimmerbezeichnung = Zimmerbezeichnung.Substring(0, 1)
                zmNr = zmNr.Substring(0, 1)
            Else
                Zimmerbezeichnung = ""
                zmNr = ""
            End If

            ' Two panels per row. Panel 1 and each later odd panel start a row with False, and for
            ' panels 3, 5 and so on the cursor first moves down one scaled room height plus one.
            ' Even panels share the row with True.
            If Btnnr = 1 Then
                ZimmerRaum_anlegen(ZimButton, ZimmerButtonText, belegteRaumLinie * FaktorAufloesungY, zmnrVon, zmnrBis, Btnnr, Zimmerbezeichnung, zmNr, False)
            ElseIf Btnnr Mod 2 <> 0 Then
                belegteRaumLinie = belegteRaumLinie + (CInt(topDownRaum * FaktorAufloesungY) + 1)
                ZimmerRaum_anlegen(ZimButton, ZimmerButtonText, belegteRaumLinie * FaktorAufloesungY, zmnrVon, zmnrBis, Btnnr, Zimmerbezeichnung, zmNr, False)
            Else
                ZimmerRaum_anlegen(ZimButton, ZimmerButtonText, belegteRaumLinie * FaktorAufloesungY, zmnrVon, zmnrBis, Btnnr, Zimmerbezeichnung, zmNr, True)
            End If

            ' From 50 entries upward the panel is calculated with the True flag, so
            ' Berechnung_der_Zimmerbuttons receives the full remaining count together with that
            ' marker.
            If ZimmerAnzahl < 50 Then
                Berechnung_der_Zimmerbuttons(pnlzmGross.Width, pnlzmGross.Height, ZimmerAnzahl, pnlzmGross, False)
            Else
                Berechnung_der_Zimmerbuttons(pnlzmGross.Width, pnlzmGross.Height, ZimmerAnzahl, pnlzmGross, True)
            End If
            ' Each button takes one entry: the inner For Each reads only the first element and
            ' exits, and that element is removed afterwards, so the next button gets the next
            ' room.
            For Each TischBtn In pnlzmGross.Controls

                If Zimmer_im_Reservation_grafisch_aufgebaut Then
                    For Each ZimNr In alleZimmerNr
                        TischBtn.Name = "Zimmer" & " " & ZimNr & ""
                        TischBtn.Tag = "" & ZimNr & ""
                        ' Takes the first guest name; Remove then drops the first equal string,
                        ' which is that same element, keeping the name list aligned with
                        ' alleZimmerNr.
                        For Each Gastname In All_Gaste_mit_Zimmerbelegung
                            Buttonname = Gastname
                            Exit For
                        Next
                        All_Gaste_mit_Zimmerbelegung.Remove(Gastname)

                        vollstaendig_in_reservat = False
                        Tischindex = 0
                        ' Looks up the first row for this room to read Gastinfo and Tischnummer. A
                        ' non-empty Gastinfo adds "(Info)", and a non-zero Tischnummer adds "Ti:"
                        ' with the table number.
                        For Each GastRow In eingecheckteZimmerDT.Rows
                            If CDbl(GastRow("Zimmernummer")) = ZimNr Then

                                If IsDBNull(GastRow("Gastinfo")) Then
                                    GastInf = False
                                Else
                                    If Trim(GastRow("Gastinfo")) = "" Then
                                        GastInf = False
                                    Else
                                        GastInf = True
                                    End If
                                End If
                                If IsDBNull(GastRow("Tischnummer")) Then
                                    vollstaendig_in_reservat = False
                                Else
                                    If CInt(GastRow("Tischnummer")) = 0 Then
                                        vollstaendig_in_reservat = False
                                    Else
                                        Tischindex = GastRow("Tischnummer")
                                        vollstaendig_in_reservat = True
                                    End If
                                End If
                                Exit For
                            End If
                        Next
                        ' "(Info)" takes priority over the table number; the guest name goes on a
                        ' second line only when one exists.
                        If Buttonname = "" Then
                            If GastInf = True Then
                                TischBtn.Text = "" & ZimNr & " (Info)"
                            Else
                                TischBtn.Text = "" & ZimNr & ""
                            End If
                        Else
                            If GastInf = True Then
                                TischBtn.Text = "" & ZimNr & " (Info)" & System.Environment.NewLine & "" & Buttonname & ""
                            ElseIf vollstaendig_in_reservat = True Then
                                TischBtn.Text = "" & ZimNr & " " & "Ti:" & Tischindex.ToString & System.Environment.NewLine & "" & Buttonname & ""
                            Else
                                TischBtn.Text = "" & ZimNr & "" & System.Environment.NewLine & "" & Buttonname & ""
                            End If
                        End If


                        'Prüfung - ist ein Gast dem Zimmer zugeordnet?
                        '------------------------------------------------

                        Dim db_belegterTisch As Boolean = False
                        Dim TischWert As Double = 0
                        Dim ZimmerWertVon As Double = 0
                        Dim ZimmerWertBis As Double = 0
                        Dim teilweise_in_resi As Boolean = False
                        ' The first occupied entry equal to the room number, or within ZimNr to
                        ' ZimNr + 0.99, is removed: room 12 matches 12, 12.3 or 12.99. Exit For
                        ' follows Remove directly because an ArrayList enumerator throws once its
                        ' list changes.
                        For Each bTisch As String In alBelegte_Tische
                            TischWert = Double.Parse(bTisch)
                            ZimmerWertVon = ZimNr
                            ZimmerWertBis = ZimmerWertVon + 0.99

                            If CStr(ZimNr) = bTisch Or (TischWert >= ZimmerWertVon And TischWert <= ZimmerWertBis) Then
                                alBelegte_Tische.Remove(bTisch)
                                Exit For
                            End If
                        Next
                        ' alAllebelegtenTische is only read here. A range match passes the integer
                        ' part and True to Tischrot_violett, and its result chooses OrangeRed over
                        ' light red for the occupied room.
                        For Each bTisch As String In alAllebelegtenTische
                            TischWert = Double.Parse(bTisch)
                            ZimmerWertVon = ZimNr
                            ZimmerWertBis = ZimmerWertVon + 0.99
                            If CStr(ZimNr) = bTisch Or (TischWert >= ZimmerWertVon And TischWert <= ZimmerWertBis) Then
                                If (TischWert >= ZimmerWertVon And TischWert <= ZimmerWertBis) Then
                                    teilweise_in_resi = True
                                Else
                                    teilweise_in_resi = False
                                End If
                                db_belegterTisch = True
                                If teilweise_in_resi = True Then
                                    Reservat_is_violett = Tischrot_violett(CInt(Fix(TischWert)), teilweise_in_resi)
                                Else
                                    Reservat_is_violett = Tischrot_violett(CDbl(bTisch))
                                End If

                                teilweise_in_resi = False
                                Exit For
                            End If

                        Next
                        If db_belegterTisch = True Then

                            If Reservat_is_violett = True Then
                                TischBtn.ForeColor = Color.Black
                                TischBtn.BackColor = Color.OrangeRed
                            Else
                                TischBtn.ForeColor = Color.Black
                                TischBtn.BackColor = Color.FromArgb(255, &H80, &H80)
                            End If

                        Else
                            ' Rooms without an occupied entry keep a dark red text on
                            ' LightSteelBlue.
                            TischBtn.ForeColor = Color.FromArgb(68, 0, 0)
                            TischBtn.BackColor = Color.LightSteelBlue
                        End If

                        ' The font shrinks with the number of buttons in the panel: up to 25 use
                        ' size 10, up to 36 use 9, and more use 8, all times FaktorAufloesungX.
                        ' For example, 30 buttons at factor 1 give Arial 9.
                        total_zimmer_belegte_Tische = pnlzmGross.Controls.Count
                        If total_zimmer_belegte_Tische <= 25 Then
                            SchriftFont = "Arial"
                            SchriftGroesse = CInt(10 * FaktorAufloesungX)
                        ElseIf total_zimmer_belegte_Tische <= 36 Then
                            SchriftFont = "Arial"
                            SchriftGroesse = CInt(9 * FaktorAufloesungX)
                        ElseIf total_zimmer_belegte_Tische <= 49 Then
                            SchriftFont = "Arial"
                            SchriftGroesse = CInt(8 * FaktorAufloesungX)
                        Else
                            SchriftFont = "Arial"
                            SchriftGroesse = CInt(8 * FaktorAufloesungX)
                        End If

                        TischBtn.Font = New System.Drawing.Font("" & SchriftFont & "", SchriftGroesse, FontStyle.Regular)
                        TischBtn.AllowDrop = False
                        Exit For
                    Next
                    ' ZimNr keeps the first value after Exit For, and Remove drops the first boxed
                    ' Double equal to it, moving the queue on for the next button.
                    alleZimmerNr.Remove(ZimNr)

                Else
                    For Each ZimNr In alleZimmerNr_ohne_ID

                        ' The number is turned into text by culture; a single decimal digit gets a
                        ' trailing zero, so 12.5 (from Tischnummer 1250) becomes 12.50.
                        zmNrohneID = ZimNr

                        If Kultur_Schweiz Then
                            If zmNrohneID.IndexOf(".") = -1 Then
                                zmNrohneID = ZimNr
                            Else
                                If zmNrohneID.Length - zmNrohneID.LastIndexOf(".") = 2 Then
                                    zmNrohneID = zmNrohneID.Insert(zmNrohneID.Length, "0")
                                End If
                            End If
                        Else
                            If zmNrohneID.IndexOf(",") = -1 Then
                                zmNrohneID = ZimNr
                            Else
                                If zmNrohneID.Length - zmNrohneID.LastIndexOf(",") = 2 Then
                                    zmNrohneID = zmNrohneID.Insert(zmNrohneID.Length, "0")
                                End If
                            End If
                        End If


                        TischBtn.Name = "Zimmer" & " " & zmNrohneID & ""
                        TischBtn.Tag = "" & zmNrohneID & ""
                        ' Takes the first regular-guest name and the first Gastname2 as a third
                        ' line, then removes both so the parallel lists stay aligned.
                        For Each Gastname In alleGaesteBisDatum
                            Buttonname = Gastname
                            Exit For
                        Next
                        alleGaesteBisDatum.Remove(Gastname)
                        For Each Gastname2 In alleGaesteName2
                            Bemerkung = Gastname2
                            Exit For
                        Next
                        alleGaesteName2.Remove(Gastname2)

                        If Buttonname = "" Then
                            TischBtn.Text = "" & zmNrohneID & ""
                        Else
                            TischBtn.Text = "" & zmNrohneID & "" & System.Environment.NewLine & "" & Buttonname & "" & System.Environment.NewLine & "" & Bemerkung & ""
                        End If


                        'Prüfung - ist ein Gast dem Zimmer zugeordnet?
                        '------------------------------------------------

                        Dim Belegtertisch_liegt_in_Reservat As Boolean = False
                        Dim TischWert As Double = 0
                        Dim ZimmerWertVon As Double = 0
                        Dim ZimmerWertBis As Double = 0
                        Dim vollstaendig_in_resi As Boolean = False

                        ' Same matching as for checked-in rooms: the first entry in the 0.99 range
                        ' is removed, with Exit For right after Remove so the enumerator never
                        ' runs on a changed list.
                        For Each bTisch As String In alBelegte_Tische
                            TischWert = Double.Parse(bTisch)
                            ZimmerWertVon = ZimNr
                            ZimmerWertBis = ZimmerWertVon + 0.99
                            If CStr(ZimNr) = bTisch Or (TischWert >= ZimmerWertVon And TischWert <= ZimmerWertBis) Then
                                alBelegte_Tische.Remove(bTisch)
                                Exit For
                            End If
                        Next
                        For Each bTisch As String In alAllebelegtenTische
                            TischWert = Double.Parse(bTisch)
                            ZimmerWertVon = ZimNr
                            ZimmerWertBis = ZimmerWertVon + 0.99
                            If CStr(ZimNr) = bTisch Or (TischWert >= ZimmerWertVon And TischWert <= ZimmerWertBis) Then
                                If (TischWert >= ZimmerWertVon And TischWert <= ZimmerWertBis) Then
                                    vollstaendig_in_resi = True
                                Else
                                    vollstaendig_in_resi = False
                                End If
                                Belegtertisch_liegt_in_Reservat = True
                                If vollstaendig_in_resi = True Then
                                    Reservat_is_violett = Tischrot_violett(CInt(Fix(TischWert)), vollstaendig_in_resi)
                                Else
                                    Reservat_is_violett = Tischrot_violett(CDbl(bTisch))
                                End If
                                vollstaendig_in_resi = False
                                Exit For
                            End If
                        Next

                        If Belegtertisch_liegt_in_Reservat = True Then

                            If Reservat_is_violett = True Then
                                TischBtn.ForeColor = Color.Black
                                TischBtn.BackColor = Color.OrangeRed
                            Else
                                TischBtn.ForeColor = Color.Black
                                TischBtn.BackColor = Color.FromArgb(255, &H80, &H80)
                            End If

                        Else
                            TischBtn.ForeColor = Color.FromArgb(68, 0, 0)
                            TischBtn.BackColor = Color.LightSteelBlue
                        End If

                        total_zimmer_belegte_Tische = pnlzmGross.Controls.Count
                        If total_zimmer_belegte_Tische <= 25 Then
                            SchriftFont = "Arial"
                            SchriftGroesse = CInt(10 * FaktorAufloesungX)
                        ElseIf total_zimmer_belegte_Tische <= 36 Then
                            SchriftFont = "Arial"
                            SchriftGroesse = CInt(9 * FaktorAufloesungX)
                        ElseIf total_zimmer_belegte_Tische <= 49 Then
                            SchriftFont = "Arial"
                            SchriftGroesse = CInt(8 * FaktorAufloesungX)
                        Else
                            SchriftFont = "Arial"
                            SchriftGroesse = CInt(8 * FaktorAufloesungX)
                        End If

                        TischBtn.Font = New System.Drawing.Font("" & SchriftFont & "", SchriftGroesse, FontStyle.Regular)
                        TischBtn.AllowDrop = False
                        Exit For
                    Next
                    ' Removing the used number lets the next button of this or the following panel
                    ' take the next regular-guest entry.
                    alleZimmerNr_ohne_ID.Remove(ZimNr)
                End If
            Next
            gefunden_Gastname = False

        Next
        ' With an even panel count the last row is full, so the cursor moves down by
        ' buttonHeightRaum before the occupied-tables area is placed; with an odd count the area
        ' shares the last row.
        If AnzahlZimmer_gesamt = 0 Then
            belegteTische_Raumanlegen(BelegterTisch, (belegteRaumLinie * FaktorAufloesungY), False)
        ElseIf AnzahlZimmer_gesamt Mod 2 <> 0 Then
            belegteTische_Raumanlegen(BelegterTisch, (belegteRaumLinie * FaktorAufloesungY), True)
        Else
            belegteRaumLinie = belegteRaumLinie + buttonHeightRaum
            belegteTische_Raumanlegen(BelegterTisch, (belegteRaumLinie * FaktorAufloesungY), False)
        End If
    End Sub
End Class
