' Builds the table plan. For each visible row of dtButtonsAuslesen it puts one main control on the
' panel from aktPanel. That control is an upright OvalButton, a standard Windows Forms Button or a
' rotated OvalButton. It is placed and sized from the row scaled by FaktorAufloesungX/Y and
' labelled with the table number, plus room number and name where Tischnr_Zimmerauslesen finds a
' room. Occupancy comes from alBelegte_Tische, where each matching entry is used up by one table,
' and from alTische_vernachlaessigt, which turns red tables magenta. Each table can also get
' hidden comma sub-table controls tagged "tag,10", "tag,20" and so on, which
' Kommatische_verschieben handles after each is added. The flag Buttonrotiert_eingetragen outlives
' a build, so the next build clears the rotated-table entries before it starts.
Partial Public Class frmTischplan
    Inherits System.Windows.Forms.Form


    ' Buttons für die Tische erstellen 

    Private Sub CreateButtons()

        Dim current_tag As Integer = 0
        Dim Tischzuordnung As String
        Dim g, s, i As Integer
        Dim schleife As Integer
        Dim komma As Integer
        Dim tischnummer As String
        Dim farbeText As Integer
        Dim farbeTisch As Integer
        Dim farbeTisch2 As Integer
        Dim ZahlButtonsArt As Integer
        Dim bButtonRund As Boolean
        Dim ButtonHeightMitKommata As Integer
        Dim ButtonWidthMitKommata As Integer
        Dim utiefe As Integer
        Dim breite As Integer
        Dim rundButton As Integer
        Dim schriftart As String
        Dim sektion As Boolean
        Dim schriftsize As Single
        Dim panelAktuell As Panel
        Dim ktrenndicke As Integer
        Dim bRotateButton As Boolean
        Dim startposx As Integer
        Dim startposy As Integer
        Dim hauptTag As String = ""
        Dim bVernachlTisch As Boolean
        bVernachlTisch = False
        Dim bTischIstbelegt As Boolean
        ' zahlzuTisch holds the parsed occupancy entry. tischVon and tischBis hold the numeric
        ' range, from the table label to the label plus 0.99, that the entry must fall in.
        Dim zahlzuTisch As Double = 0
        Dim tischVon As Double = 0
        Dim tischBis As Double = 0
        bTischIstbelegt = False

        Dim strSuchAusdruck As String
        Dim bCheckButtonMitRot As Boolean = False
        ' Number of comma sub-tables read per row. A value of 0 or less creates none, because the
        ' loops run from 0 to this value minus 1.
        Dim KommaRausgeschoben As Integer

        ' True when the last match came from the numeric range rather than the exact text. That
        ' choice selects the two-argument call of Tischrot_violett.
        Dim bReihenfolgePrüfung As Boolean = False
        Dim bIstStammgast As Boolean = False
        Dim lngZimmernr As Long
        Dim IntBelZusammen As Integer
        Dim newButtonKomma As System.Windows.Forms.Button

        Dim newButton As System.Windows.Forms.Button
        Dim newButtonrund As OvalButton
        Dim newButtonrundkommaTische As OvalButton
        Dim newButtonrundKomma As OvalButton
        Dim newButtonrundRot As OvalButton
        Dim newButtonrundRotMitRand As OvalButton
        Dim newButtonrundMitRand As OvalButton


        ' Rotation entries left from the previous build are removed first. Clearing the flag then
        ' makes the first rotated table of this build register with False again.
        If Buttonrotiert_eingetragen = True Then

            Buttonrotiert_loeschen()

        End If

        Buttonrotiert_eingetragen = False
        ' Fetched once before the loop; every control created below goes onto this one panel.
        panelAktuell = aktPanel()

        ' Must run before the loop that reads dtButtonsAuslesen row by row.
        ButtonDataset_erstellen(0, 13)     ' Dataset für Buttondaten erstellen

        ' Runs before the loop because alTische_vernachlaessigt is read for every occupied table
        ' inside it.
        Tische_vernachlaessigt()      ' Hilfsliste mit Tischen erstellen, die vernachlässigt werden sollen


        ' Each row describes one table: position, size, colours, font, shape, angle and comma
        ' count. A visible row yields one main control plus KommaRausgeschoben hidden comma
        ' controls; a hidden row yields nothing.
        For Each cRow In dtButtonsAuslesen.Rows                        ' mit der ausgelesenen Tabelle arbeiten

            newButton = New System.Windows.Forms.Button

            Dim zimmernrstring As String = ""
            ' These flags are declared outside the loop, so they are reset per row; otherwise the
            ' previous table's occupied or room state would carry over. bCheckButtonMitRot is not
            ' reset, but it is only read when bTischIstbelegt was set True for this row, and that
            ' path always assigns it first.
            bVernachlTisch = False
            bTischIstbelegt = False
            bReihenfolgePrüfung = False
            lngZimmernr = 0
            bIstStammgast = False


            ' g takes the row's Winkel value. It is read even for hidden rows but only used in the
            ' rotated branch.
            g = CInt(cRow("Winkel"))

            ' A hidden table creates no control and consumes no entry of alBelegte_Tische. Its
            ' occupancy entry therefore stays in the list for later rows.
            If CInt(cRow("Sichtbar")) = 1 Then           ' Evtl. unsichtbar gemachte Buttons überspringen

                ' defaultwerte einsetzen

                ' damit keiner was vergisst

                startposx = CInt(cRow("ButtonX")) * FaktorAufloesungX
                ' Positions are multiplied by the resolution factors, e.g. ButtonX 100 with a
                ' factor of 2 gives x = 200.
                startposy = CInt(cRow("buttony")) * FaktorAufloesungY
                ' The label is trimmed here, but later comparisons trim it again, so spacing never
                ' affects a match.
                tischnummer = Trim(CStr(cRow("Bezeichnung")))


                ' irgendein makro ist belegt
                ' da ja alle tische als belegt eingetragen sind (nötig für portierbarkeit), müssen jetzt alle die
                ' Tische rot dargestellt werden, die als leere Tische von einer Winmagic Variable zurückgeliefert werden

                For Each Tischzuordnung In alBelegte_Tische

                    ' Every occupancy entry must parse as a number under the current culture, or
                    ' Double.Parse throws and the plan is not built. A table label that is empty or
                    ' not a number gives NaN, so only the text comparison can match it. The label is
                    ' parsed here, before "0" is blanked further down, so a "0" label still parses.
                    zahlzuTisch = Double.Parse(Tischzuordnung)

                    If Not Double.TryParse(Trim(tischnummer), tischVon) Then tischVon = Double.NaN
                    ' Example: label "12" gives the range 12 to 12.99, so entries "12", "12.3" or
                    ' "12.5" match, while "13" and "12.995" do not.
                    tischBis = tischVon + 0.99

                    ' The first matching entry decides this table's state, and the loop stops
                    ' there unless the operator check below skips it.
                    If Trim(tischnummer) = CStr(Tischzuordnung) Or _
                                (zahlzuTisch >= tischVon And zahlzuTisch <= tischBis) Then
                        ' Records whether the numeric range caused the match, because the two
                        ' kinds of match call Tischrot_violett differently.
                        If (zahlzuTisch >= tischVon And zahlzuTisch <= tischBis) Then
                            bReihenfolgePrüfung = True
                        Else
                            bReihenfolgePrüfung = False
                        End If
                        ' When aktueller_Bediener is "10", a match changes nothing.
                        ' bTischIstbelegt is never set, the entry is not removed and the loop runs
                        ' on, so no table shows as occupied for that operator.
                        If aktueller_Bediener <> "10" Then
                            bTischIstbelegt = True
                            If bReihenfolgePrüfung = True Then
                                ' A fractional entry is cut down to its whole table number before
                                ' it is passed on.
                                bCheckButtonMitRot = Tischrot_violett(CInt(Fix(zahlzuTisch)), bReihenfolgePrüfung)
                            Else
                                ' Text-only match: the entry itself is converted with CInt and
                                ' passed without the second argument.
                                bCheckButtonMitRot = Tischrot_violett(CInt(Tischzuordnung))
                            End If
                            bReihenfolgePrüfung = False
                            ' Removing the entry lets it colour only one table; a later row with
                            ' the same label no longer finds it. Exit For follows at once, so the
                            ' loop does not continue over the changed collection.
                            alBelegte_Tische.Remove(Tischzuordnung)
                            Exit For
                        End If
                    Else
                        ' A non-matching entry clears the flag. A match leaves the loop, so after
                        ' the loop bTischIstbelegt is True exactly when an entry matched and the
                        ' operator check passed.
                        bTischIstbelegt = False

                    End If
                Next

                ' irgendein makro ist belegt
                ' da ja alle tische als belegt eingetragen sind (nötig für portierbarkeit), müssen jetzt alle die
                ' Tische rot dargestellt werden, die als leere Tische von einer Winmagic Variable zurückgeliefert werden
                If bTischIstbelegt = True Then
                    ' Only occupied tables are compared, by exact trimmed text, with
                    ' alTische_vernachlaessigt. A hit switches the red variants below to magenta.
                    For Each Tischzuordnung In alTische_vernachlaessigt      ' soll so spalte angepasst bleiben!!!!

                        If Trim(tischnummer) = CStr(Tischzuordnung) Then

                            bVernachlTisch = True
                            Exit For
                        Else
                            bVernachlTisch = False
                        End If

                    Next

                End If

                ' Blanked only after the occupancy checks, so a "0" table could still match. The
                ' blank label then skips the room lookup and leaves the button without text.
                If Trim(tischnummer) = "0" Then
                    tischnummer = ""
                End If


                If tischnummer <> "" Then

                    ' A room number of 0 means no room is linked. Any other value sets
                    ' bIstStammgast and loads the name shown in the label.
                    lngZimmernr = Tischnr_Zimmerauslesen(Trim(tischnummer))

                    If lngZimmernr = 0 Then
                        bIstStammgast = False
                    Else
                        bIstStammgast = True
                        ' The text "keindsvorhanden" from this call is treated below as a marker.
                        ' The label then shows "/XX" and the room number without a name.
                        zimmernrstring = Tischbelegung_Nameauslesen(lngZimmernr)
                    End If

                End If

                ' hauptTag becomes Tag and Name of the main control and the prefix of each comma
                ' control, e.g. "T5" and "T5,10".
                hauptTag = Trim(cRow("ButtonTag"))

                ' Muster => 
                ' Anzahl der bisher zusammengelegten Tische errechnen
                IntBelZusammen = Anzahlzusammengelegter_Tische(hauptTag)


                ' Default size: width scaled by the X factor, height by the Y factor. The oval and
                ' rotated branches recompute both with the factors swapped.
                breite = CInt(cRow("SizeW")) * FaktorAufloesungX
                utiefe = CInt(cRow("SizeH")) * FaktorAufloesungY

                ' TischFarbe and TischFarbe2 are ARGB integers used as the two gradient colours of
                ' free oval tables. A standard button uses only TischFarbe.
                farbeTisch = cRow("TischFarbe")
                rundButton = cRow("TischRund")
                ZahlButtonsArt = cRow("TischButton")
                farbeTisch2 = cRow("TischFarbe2")

                farbeText = CInt(cRow("Schriftfarbe"))

                ' Only the standard-button branch relies on this; oval controls set their own
                ' ForeColor and Font later.
                newButton.ForeColor = Color.FromArgb(farbeText)

                schriftart = Trim(cRow("Schriftart"))
                ' The font size scales with the X factor only, in every branch.
                schriftsize = CSng(cRow("Schriftgroesse")) * FaktorAufloesungX

                newButton.Font = New Font("" & schriftart & "", schriftsize, FontStyle.Regular)

                KommaRausgeschoben = CInt(cRow("Tischkomma"))

                ' sektion is the opposite of Button_enabled, and every control of this row gets
                ' Enabled = sektion. Controls are therefore enabled exactly when Button_enabled
                ' returns False.
                If Button_enabled(hauptTag) = True Then
                    sektion = False
                Else
                    sektion = True
                End If

                ' Shape choice: TischRund = 1 gives an upright OvalButton. Otherwise TischButton =
                ' 1 gives a standard Button, and anything else a rotated OvalButton; TischRund
                ' wins when both are 1.
                If rundButton = 1 Then
                    ' For ovals, width uses the Y factor and height the X factor, the reverse of
                    ' the default above.
                    breite = CInt(cRow("SizeW")) * FaktorAufloesungY
                    utiefe = CInt(cRow("SizeH")) * FaktorAufloesungX

                    ' Muster => das Makro ist ja bereits rot weil belegt
                    ' Die Tische, die für zusammenzulegende Tische stehen werden
                    ' wieder normal angezeigt, also dunkleres rot, der an welchen
                    ' angehangen werden soll auch rot, ist aber noch Button

                    If bTischIstbelegt = True Then
                        ' Colour rules, the same in all three branches. Occupied with
                        ' Tischrot_violett True gives red, or magenta when the table is in
                        ' alTische_vernachlaessigt. Occupied with False gives Farbe_fremdbelegt. A
                        ' free table keeps the row's own colours. Occupied tables always get black
                        ' text.
                        If bCheckButtonMitRot = True Then
                            If bVernachlTisch = True Then
                                ' Both gradient colours are the same, so the oval shows one solid
                                ' colour. The sixth constructor argument is 1 in this upright
                                ' branch and 0 in the rotated one.
                                newButtonrundRotMitRand = New OvalButton(Color.Magenta, Color.Magenta, FarbAngle, breite, utiefe, 1, 0)
                                newButtonrundRotMitRand.SetBounds(startposx, startposy, breite, utiefe)
                                If bIstStammgast = False Then
                                    newButtonrundRotMitRand.text = tischnummer
                                Else
                                    ' Label forms, e.g. table 12 with room 305: "12/XX 305 -" when
                                    ' the marker comes back. Otherwise "12/ZI 305 -", a new line
                                    ' and the name, or "12/SG 305 -" and the name when
                                    ' Zimmernr_istStammgast returns True. The same rules repeat in
                                    ' every branch below.
                                    If zimmernrstring = "keindsvorhanden" Then
                                        newButtonrundRotMitRand.text = tischnummer & "/XX " & lngZimmernr & " -"
                                    Else
                                        If Zimmernr_istStammgast(lngZimmernr) = False Then
                                            newButtonrundRotMitRand.text = tischnummer & "/ZI " & lngZimmernr & " -" & Environment.NewLine & "" & zimmernrstring & ""
                                        Else
                                            newButtonrundRotMitRand.text = tischnummer & "/SG " & lngZimmernr & " -" & Environment.NewLine & "" & zimmernrstring & ""
                                        End If
                                    End If

                                End If
                                newButtonrundRotMitRand.Tag = hauptTag
                                newButtonrundRotMitRand.Name = hauptTag
                                newButtonrundRotMitRand.ForeColor = Color.Black
                                newButtonrundRotMitRand.Font = New Font("" & schriftart & "", schriftsize, FontStyle.Regular)
                                If sektion = False Then
                                    newButtonrundRotMitRand.Enabled = False
                                Else
                                    newButtonrundRotMitRand.Enabled = True
                                End If
                                ' Added without mouse handlers. In this method only the standard
                                ' buttons and their comma buttons get handlers.
                                panelAktuell.Controls.Add(newButtonrundRotMitRand)
                            Else
                                newButtonrundMitRand = New OvalButton(Color.Red, Color.Red, FarbAngle, breite, utiefe, 1, 0)
                                newButtonrundMitRand.SetBounds(startposx, startposy, breite, utiefe)
                                If bIstStammgast = False Then
                                    newButtonrundMitRand.text = tischnummer
                                Else
                                    If zimmernrstring = "keindsvorhanden" Then
                                        newButtonrundMitRand.text = tischnummer & "/XX " & lngZimmernr & " -"
                                    Else
                                        If Zimmernr_istStammgast(lngZimmernr) = False Then
                                            newButtonrundMitRand.text = tischnummer & "/ZI " & lngZimmernr & " -" & Environment.NewLine & "" & zimmernrstring & ""
                                        Else
                                            newButtonrundMitRand.text = tischnummer & "/SG " & lngZimmernr & " -" & Environment.NewLine & "" & zimmernrstring & ""
                                        End If
                                    End If
                                End If
                                newButtonrundMitRand.Tag = hauptTag
                                newButtonrundMitRand.Name = hauptTag
                                newButtonrundMitRand.ForeColor = Color.Black
                                newButtonrundMitRand.Font = New Font("" & schriftart & "", schriftsize, FontStyle.Regular)
                                If sektion = False Then
                                    newButtonrundMitRand.Enabled = False
                                Else
                                    newButtonrundMitRand.Enabled = True
                                End If
                                panelAktuell.Controls.Add(newButtonrundMitRand)
                            End If

                        Else                                                ' Tisch ist fremdbelegt, aber noch kein Button

                            ' Occupied, but Tischrot_violett returned False: a solid oval in
                            ' Farbe_fremdbelegt.
                            newButtonrundkommaTische = New OvalButton(Farbe_fremdbelegt, Farbe_fremdbelegt, FarbAngle, breite, utiefe, 1, 0)
                            newButtonrundkommaTische.SetBounds(startposx, startposy, breite, utiefe)
                            If bIstStammgast = False Then
                                newButtonrundkommaTische.text = tischnummer
                            Else
                                If zimmernrstring = "keindsvorhanden" Then
                                    newButtonrundkommaTische.text = tischnummer & "/XX " & lngZimmernr & " -"
                                Else
                                    If Zimmernr_istStammgast(lngZimmernr) = False Then
                                        newButtonrundkommaTische.text = tischnummer & "/ZI " & lngZimmernr & " -" & Environment.NewLine & "" & zimmernrstring & ""
                                    Else
                                        newButtonrundkommaTische.text = tischnummer & "/SG " & lngZimmernr & " -" & Environment.NewLine & "" & zimmernrstring & ""
                                    End If
                                End If
                            End If
                            newButtonrundkommaTische.Tag = hauptTag
                            newButtonrundkommaTische.Name = hauptTag
                            newButtonrundkommaTische.ForeColor = Color.Black
                            newButtonrundkommaTische.Font = New Font("" & schriftart & "", schriftsize, FontStyle.Regular)
                            If sektion = False Then
                                newButtonrundkommaTische.Enabled = False
                            Else
                                newButtonrundkommaTische.Enabled = True
                            End If
                            panelAktuell.Controls.Add(newButtonrundkommaTische)

                        End If


                    Else                                ' alles nach alter Art

                        ' Free table: gradient from TischFarbe to TischFarbe2 at FarbAngle, with
                        ' the row's own text colour.
                        newButtonrund = New OvalButton(Color.FromArgb(farbeTisch), _
                                                       Color.FromArgb(farbeTisch2), FarbAngle, breite, utiefe, 1, 0)
                        newButtonrund.SetBounds(startposx, startposy, breite, utiefe)
                        If bIstStammgast = False Then
                            newButtonrund.text = tischnummer
                        Else
                            If zimmernrstring = "keindsvorhanden" Then
                                newButtonrund.text = tischnummer & "/XX " & lngZimmernr & " -"
                            Else
                                If Zimmernr_istStammgast(lngZimmernr) = False Then
                                    newButtonrund.text = tischnummer & "/ZI " & lngZimmernr & " -" & Environment.NewLine & "" & zimmernrstring & ""
                                Else
                                    newButtonrund.text = tischnummer & "/SG " & lngZimmernr & " -" & Environment.NewLine & "" & zimmernrstring & ""
                                End If
                            End If
                        End If

                        newButtonrund.Tag = hauptTag
                        newButtonrund.Name = hauptTag
                        newButtonrund.ForeColor = Color.FromArgb(farbeText)
                        newButtonrund.Font = New Font("" & schriftart & "", schriftsize, FontStyle.Regular)
                        If sektion = False Then
                            newButtonrund.Enabled = False
                        Else
                            newButtonrund.Enabled = True
                        End If

                        panelAktuell.Controls.Add(newButtonrund)

                        ' Die Komatische nicht rund, größer als die Tische
                        ' brauchen alle die gleichen Dimensionen, damit das Verschieben auch funktioniert

                    End If

                    ' komma runs 10, 20, 30 and so on. With KommaRausgeschoben 2 and tag "T5", the
                    ' controls are tagged and named "T5,10" and "T5,20" and labelled ",10" and
                    ' ",20".
                    For schleife = 0 To KommaRausgeschoben - 1
                        ' KommaRausgeschoben: Anzahl der Komma Rund
                        komma = (schleife + 1) * 10

                        newButtonrundkommaTische = New OvalButton(Color.FromArgb(farbeTisch), _
                                                                  Color.FromArgb(farbeTisch2), FarbAngle, breite, TischTeilungWidth, 1, 0)
                        ' x is offset by utiefe, one TischTeilungWidth per step and 2 more pixels
                        ' per step. E.g. startposx 100, utiefe 60, TischTeilungWidth 20 gives 162,
                        ' then 184. The bounds use the table's full width and height.
                        newButtonrundkommaTische.SetBounds(startposx + utiefe + TischTeilungWidth * schleife + (schleife + 1) * 2, startposy, breite, utiefe)
                        newButtonrundkommaTische.text = "," & CStr(komma) & ""
                        newButtonrundkommaTische.Tag = "" & hauptTag & "," & komma & ""
                        newButtonrundkommaTische.Name = "" & hauptTag & "," & komma & ""
                        newButtonrundkommaTische.ForeColor = Color.FromArgb(farbeText)
                        newButtonrundkommaTische.Font = New Font("" & schriftart & "", schriftsize, FontStyle.Regular)
                        If sektion = False Then
                            newButtonrundkommaTische.Enabled = False
                        Else
                            newButtonrundkommaTische.Enabled = True
                        End If
                        ' Comma controls are created hidden; this method only adds them.
                        newButtonrundkommaTische.Visible = False
                        panelAktuell.Controls.Add(newButtonrundkommaTische)
                        ' Called once per comma control, right after it is added, with True for
                        ' the oval variant.
                        Kommatische_verschieben(panelAktuell, hauptTag, True)

                    Next

                ElseIf ZahlButtonsArt = 1 Then

                    ' The Button created at the top of each row is used only in this branch.
                    newButton.SetBounds(startposx, startposy, breite, utiefe)
                    If bIstStammgast = False Then
                        newButton.Text = tischnummer
                    Else
                        If zimmernrstring = "keindsvorhanden" Then
                            newButton.Text = tischnummer & "/XX " & lngZimmernr & " -"
                        Else
                            If Zimmernr_istStammgast(lngZimmernr) = False Then
                                newButton.Text = tischnummer & "/ZI " & lngZimmernr & " -" & Environment.NewLine & "" & zimmernrstring & ""
                            Else
                                newButton.Text = tischnummer & "/SG " & lngZimmernr & " -" & Environment.NewLine & "" & zimmernrstring & ""
                            End If
                        End If
                    End If


                    newButton.Tag = hauptTag
                    newButton.Name = hauptTag
                    newButton.ForeColor = Color.FromArgb(farbeText)
                    newButton.Font = New Font("" & schriftart & "", schriftsize, FontStyle.Regular)

                    ' Same colour rules as the ovals, applied as BackColor. The black text
                    ' replaces the Schriftfarbe set just above.
                    If bTischIstbelegt = True Then
                        If bCheckButtonMitRot = True Then
                            If bVernachlTisch = True Then
                                newButton.BackColor = Color.Magenta
                            Else
                                newButton.BackColor = Color.Red
                            End If
                        Else
                            newButton.BackColor = Farbe_fremdbelegt

                        End If
                        newButton.ForeColor = Color.Black
                    Else
                        newButton.BackColor = Color.FromArgb(farbeTisch)

                    End If
                    If sektion = False Then
                        newButton.Enabled = False
                    Else
                        newButton.Enabled = True
                    End If


                    ' Handlers are attached before the button joins the panel.
                    AddHandler newButton.MouseUp, AddressOf Button_MouseUp
                    AddHandler newButton.MouseMove, AddressOf Button_MouseMove
                    AddHandler newButton.MouseDown, AddressOf Button_MouseDown


                    panelAktuell.Controls.Add(newButton)

                    For schleife = 0 To KommaRausgeschoben - 1

                        newButtonKomma = New Windows.Forms.Button
                        komma = (schleife + 1) * 10

                        ' ktrenndicke is breite minus TischTeilungWidth, so the width breite -
                        ' ktrenndicke below equals TischTeilungWidth.
                        ktrenndicke = breite - TischTeilungWidth
                        ' Each comma button sits to the right of the table. E.g. startposx 100,
                        ' breite 80, TischTeilungWidth 20 gives x = 182, then 204, each 20 wide
                        ' and as tall as the table.
                        newButtonKomma.SetBounds(startposx + breite + (2 * (schleife + 1)) + schleife * TischTeilungWidth, startposy, breite - ktrenndicke, utiefe)


                        newButtonKomma.Text = "," & CStr(komma) & ""
                        newButtonKomma.Tag = "" & hauptTag & "," & komma & ""
                        newButtonKomma.Name = "" & hauptTag & "," & komma & ""
                        newButtonKomma.ForeColor = Color.FromArgb(farbeText)
                        newButtonKomma.Font = New Font("" & schriftart & "", schriftsize, FontStyle.Regular)
                        ' Comma buttons keep TischFarbe even when the table itself is shown as
                        ' occupied.
                        newButtonKomma.BackColor = Color.FromArgb(farbeTisch)
                        If sektion = False Then
                            newButtonKomma.Enabled = False
                        Else
                            newButtonKomma.Enabled = True
                        End If
                        AddHandler newButtonKomma.MouseUp, AddressOf Button_MouseUp
                        AddHandler newButtonKomma.MouseMove, AddressOf Button_MouseMove
                        AddHandler newButtonKomma.MouseDown, AddressOf Button_MouseDown
                        newButtonKomma.Visible = False
                        panelAktuell.Controls.Add(newButtonKomma)
                        ' Called with False here, where the oval comma controls pass True.
                        Kommatische_verschieben(panelAktuell, hauptTag, False)

                    Next

                Else

                    ' Rotated oval: size recomputed with swapped factors, as in the upright oval
                    ' branch.
                    breite = CInt(cRow("SizeW")) * FaktorAufloesungY
                    utiefe = CInt(cRow("SizeH")) * FaktorAufloesungX

                    ' The angle is stored in clsRotieren before any rotated control is built;
                    ' ErsterWert is read from it below for the offset.
                    clsRotieren.rotWinkel = g        ' der entsprechende Winkel

                    ' Fenster ist NICHT unverschoben
                    If g <> 0 Then

                        ' The first rotated table of a build is registered with the flag False,
                        ' then the flag is set, so later tables pass True. An angle of 0 registers
                        ' nothing.
                        If Buttonrotiert_eingetragen = False Then                           ' der tag nicht übereinstimmt

                            Buttonrotiert_eintragen(Buttonrotiert_eingetragen, hauptTag)

                            Buttonrotiert_eingetragen = True

                        Else

                            Buttonrotiert_eintragen(Buttonrotiert_eingetragen, hauptTag)

                        End If

                    End If


                    ' Die Komatische nicht rund, größer als die Tische
                    ' brauchen alle die gleichen Dimensionen, damit das Verschieben auch funktioniert

                    ' Muster => das Makro ist ja bereits rot weil belegt
                    ' Die Tische, die für zusammenzulegende Tische stehen werden
                    ' wieder normal angezeigt, also dunkleres rot, der an welchen
                    ' angehangen werden soll auch rot, ist aber noch Button
                    If bTischIstbelegt = True Then
                        If bCheckButtonMitRot = True Then
                            If bVernachlTisch = True Then
                                newButtonrundRot = New OvalButton(Color.Magenta, Color.Magenta, FarbAngle, breite, utiefe, 0, 0)

                                ' Angles above 90 shift the control left by
                                ' clsRotieren.ErsterWert. An angle of 90 or less keeps startposx,
                                ' e.g. 180 shifts and 90 does not.
                                If clsRotieren.rotWinkel > 90 Then
                                    newButtonrundRot.SetBounds(startposx - clsRotieren.ErsterWert, _
                                                           startposy, breite, utiefe)
                                Else

                                    newButtonrundRot.SetBounds(startposx, startposy, breite, utiefe)

                                End If

                                If bIstStammgast = False Then
                                    newButtonrundRot.text = tischnummer
                                Else
                                    If zimmernrstring = "keindsvorhanden" Then
                                        newButtonrundRot.text = tischnummer & "/XX " & lngZimmernr & " -"
                                    Else
                                        If Zimmernr_istStammgast(lngZimmernr) = False Then
                                            newButtonrundRot.text = tischnummer & "/ZI " & lngZimmernr & " -" & Environment.NewLine & "" & zimmernrstring & ""
                                        Else
                                            newButtonrundRot.text = tischnummer & "/SG " & lngZimmernr & " -" & Environment.NewLine & "" & zimmernrstring & ""
                                        End If
                                    End If

                                End If

                                newButtonrundRot.Tag = hauptTag
                                newButtonrundRot.Name = hauptTag
                                newButtonrundRot.ForeColor = Color.Black
                                newButtonrundRot.Font = New Font("" & schriftart & "", schriftsize, FontStyle.Regular)

                                If sektion = False Then
                                    newButtonrundRot.Enabled = False
                                Else
                                    newButtonrundRot.Enabled = True
                                End If
                                panelAktuell.Controls.Add(newButtonrundRot)
                            Else

                                newButtonrund = New OvalButton(Color.Red, Color.Red, FarbAngle, breite, utiefe, 0, 0)

                                If clsRotieren.rotWinkel > 90 Then
                                    newButtonrund.SetBounds(startposx - clsRotieren.ErsterWert, _
                                                           startposy, breite, utiefe)
                                Else

                                    newButtonrund.SetBounds(startposx, startposy, breite, utiefe)

                                End If

                                If bIstStammgast = False Then
                                    newButtonrund.text = tischnummer
                                Else
                                    If zimmernrstring = "keindsvorhanden" Then
                                        newButtonrund.text = tischnummer & "/XX " & lngZimmernr & " -"
                                    Else
                                        If Zimmernr_istStammgast(lngZimmernr) = False Then
                                            newButtonrund.text = tischnummer & "/ZI " & lngZimmernr & " -" & Environment.NewLine & "" & zimmernrstring & ""
                                        Else
                                            newButtonrund.text = tischnummer & "/SG " & lngZimmernr & " -" & Environment.NewLine & "" & zimmernrstring & ""
                                        End If
                                    End If
                                End If
                                newButtonrund.Tag = hauptTag
                                newButtonrund.Name = hauptTag
                                newButtonrund.ForeColor = Color.Black
                                newButtonrund.Font = New Font("" & schriftart & "", schriftsize, FontStyle.Regular)
                                If sektion = False Then
                                    newButtonrund.Enabled = False
                                Else
                                    newButtonrund.Enabled = True
                                End If

                                panelAktuell.Controls.Add(newButtonrund)

                            End If
                        Else
                            ' Occupied, but Tischrot_violett returned False: solid
                            ' Farbe_fremdbelegt, with the same angle offset as the other rotated
                            ' variants.
                            newButtonrundkommaTische = New OvalButton(Farbe_fremdbelegt, _
                                                                            Farbe_fremdbelegt, FarbAngle, breite, utiefe, 0, 0)

                            If clsRotieren.rotWinkel > 90 Then
                                newButtonrundkommaTische.SetBounds(startposx - clsRotieren.ErsterWert, _
                                                       startposy, breite, utiefe)
                            Else

                                newButtonrundkommaTische.SetBounds(startposx, startposy, breite, utiefe)

                            End If

                            If bIstStammgast = False Then
                                newButtonrundkommaTische.text = tischnummer
                            Else
                                If zimmernrstring = "keindsvorhanden" Then
                                    newButtonrundkommaTische.text = tischnummer & "/XX " & lngZimmernr & " -"
                                Else
                                    If Zimmernr_istStammgast(lngZimmernr) = False Then
                                        newButtonrundkommaTische.text = tischnummer & "/ZI " & lngZimmernr & " -" & Environment.NewLine & "" & zimmernrstring & ""
                                    Else
                                        newButtonrundkommaTische.text = tischnummer & "/SG " & lngZimmernr & " -" & Environment.NewLine & "" & zimmernrstring & ""
                                    End If
                                End If
                            End If
                            newButtonrundkommaTische.Tag = hauptTag
                            newButtonrundkommaTische.Name = hauptTag
                            newButtonrundkommaTische.ForeColor = Color.Black
                            newButtonrundkommaTische.Font = New Font("" & schriftart & "", schriftsize, FontStyle.Regular)
                            If sektion = False Then
                                newButtonrundkommaTische.Enabled = False
                            Else
                                newButtonrundkommaTische.Enabled = True
                            End If


                            panelAktuell.Controls.Add(newButtonrundkommaTische)

                        End If

                    Else                                ' alles nach alter Art

                        ' Free rotated table: gradient from TischFarbe to TischFarbe2 with the
                        ' row's text colour, placed by the same angle rule.
                        newButtonrund = New OvalButton(Color.FromArgb(farbeTisch), _
                                                       Color.FromArgb(farbeTisch2), FarbAngle, breite, utiefe, 0, 0)

                        If clsRotieren.rotWinkel > 90 Then
                            newButtonrund.SetBounds(startposx - clsRotieren.ErsterWert, _
                                                   startposy, breite, utiefe)
                        Else

                            newButtonrund.SetBounds(startposx, startposy, breite, utiefe)

                        End If


                        If bIstStammgast = False Then
                            newButtonrund.text = tischnummer
                        Else
                            If zimmernrstring = "keindsvorhanden" Then
                                newButtonrund.text = tischnummer & "/XX " & lngZimmernr & " -"
                            Else
                                If Zimmernr_istStammgast(lngZimmernr) = False Then
                                    newButtonrund.text = tischnummer & "/ZI " & lngZimmernr & " -" & Environment.NewLine & "" & zimmernrstring & ""
                                Else
                                    newButtonrund.text = tischnummer & "/SG " & lngZimmernr & " -" & Environment.NewLine & "" & zimmernrstring & ""
                                End If
                            End If
                        End If

                        newButtonrund.Tag = hauptTag
                        newButtonrund.Name = hauptTag
                        newButtonrund.ForeColor = Color.FromArgb(farbeText)
                        newButtonrund.Font = New Font("" & schriftart & "", schriftsize, FontStyle.Regular)
                        If sektion = False Then
                            newButtonrund.Enabled = False
                        Else

                            newButtonrund.Enabled = True

                        End If

                        panelAktuell.Controls.Add(newButtonrund)

                        ' Die Komatische nicht rund, größer als die Tische
                        ' brauchen alle die gleichen Dimensionen, damit das Verschieben auch funktioniert


                    End If


                    For schleife = 0 To KommaRausgeschoben - 1
                        ' KommaRausgeschoben: Anzahl der Komma Rund
                        komma = (schleife + 1) * 10

                        ' With angle 0 the comma oval is built like the upright ones, with
                        ' TischTeilungWidth as its second size. Otherwise both constructor sizes
                        ' are TischTeilungWidth. SetBounds is the same in both cases.
                        If g = 0 Then

                            newButtonrundkommaTische = New OvalButton(Color.FromArgb(farbeTisch), _
                                                                      Color.FromArgb(farbeTisch2), FarbAngle, breite, TischTeilungWidth, 0, 0)
                            newButtonrundkommaTische.SetBounds(startposx + utiefe + TischTeilungWidth * schleife + (schleife + 1) * 2, startposy, breite, utiefe)
                            newButtonrundkommaTische.text = "," & CStr(komma) & ""
                            newButtonrundkommaTische.Tag = "" & hauptTag & "," & komma & ""
                            newButtonrundkommaTische.Name = "" & hauptTag & "," & komma & ""
                            newButtonrundkommaTische.ForeColor = Color.FromArgb(farbeText)
                            newButtonrundkommaTische.Font = New Font("" & schriftart & "", schriftsize, FontStyle.Regular)
                            If sektion = False Then
                                newButtonrundkommaTische.Enabled = False
                            Else
                                newButtonrundkommaTische.Enabled = True
                            End If
                            newButtonrundkommaTische.Visible = False
                            panelAktuell.Controls.Add(newButtonrundkommaTische)

                        Else

                            newButtonrundkommaTische = New OvalButton(Color.FromArgb(farbeTisch), _
                                                        Color.FromArgb(farbeTisch2), FarbAngle, TischTeilungWidth, TischTeilungWidth, 0, 0)
                            newButtonrundkommaTische.SetBounds(startposx + utiefe + TischTeilungWidth * schleife + (schleife + 1) * 2, startposy, breite, utiefe)
                            newButtonrundkommaTische.text = "," & CStr(komma) & ""
                            newButtonrundkommaTische.Tag = "" & hauptTag & "," & komma & ""
                            newButtonrundkommaTische.Name = "" & hauptTag & "," & komma & ""
                            newButtonrundkommaTische.ForeColor = Color.FromArgb(farbeText)
                            newButtonrundkommaTische.Font = New Font("" & schriftart & "", schriftsize, FontStyle.Regular)
                            If sektion = False Then
                                newButtonrundkommaTische.Enabled = False
                            Else
                                newButtonrundkommaTische.Enabled = True
                            End If
                            newButtonrundkommaTische.Visible = False
                            panelAktuell.Controls.Add(newButtonrundkommaTische)

                        End If

                        ' Runs after every comma control of a rotated table, once per iteration,
                        ' with True as for upright ovals.
                        Kommatische_verschieben(panelAktuell, hauptTag, True)


                    Next


                End If

            End If

        Next

    End Sub


End Class
