' Builds the control for one table of the seating plan. It finds the first row of
' dtButtonsAuslesen whose ButtonTag equals the given tag, scales that row's position, size and
' font by FaktorAufloesungX/Y, and adds a button to the panel returned by aktPanel. Before
' styling, it matches the table label against the shared list alBelegte_Tische, removing the
' matched entry, and against alTische_vernachlaessigt, and asks the room helpers for a number and
' name to show. The row then becomes one of three shapes, each followed by Tischkomma hidden comma
' sub-buttons. At most one row is handled per call.
Option Strict Off
Option Explicit On 
Partial Public Class frmTischplan
	Inherits System.Windows.Forms.Form
	
	''' <summary>
	''' Works only through side effects: controls are added to P and one entry may be removed from
	''' alBelegte_Tische. Rows whose tag differs are skipped. The sub returns after the first
	''' matching row even when that row is hidden, so a tag with no matching row adds nothing.
	''' </summary>
	Private Sub CreateButtons(ByVal obTag As String)
		
		
        ' Result of Tischrot_violett for the matched list entry; True picks Magenta or Red, False
        ' picks Farbe_fremdbelegt. It is not reset per row, but only one row is ever styled per
        ' call.
        Dim Belegung As Boolean
        ' Read from the row's Winkel column and handed to clsRotieren on the text-less oval path,
        ' where 0 also picks which kind of comma button is built.
        Dim WinkelButton As Integer = 0 'Winkel für das Rotieren
        Dim P As Panel
        ' Colours are stored as ARGB integers and turned into Color with Color.FromArgb: colB is
        ' the main back colour, colF the second oval colour and colSw the font colour.
        Dim colB, colF, colSw As Integer
        Dim rund As Integer
        Dim MitButton As Integer
        Dim Sch_art As String
        Dim s_gr As Single
        Dim bez As String
        Dim Kom As Integer
        Dim taste As String

        ' True when Button_enabled returns False for the tag; it then disables the main button and
        ' every comma button built for the row.
        Dim Kommata_Button As Boolean
        Dim S_W, S_H, j As Integer
        Dim ButtonX, ButtonY As Integer
        ' True only when a list match was found and the label also appears in
        ' alTische_vernachlaessigt; it is only looked at inside the matched branch.
        Dim in_Vergang As Boolean = False
        ' Ends True only when an entry of alBelegte_Tische matches and the operator is not "10",
        ' because only that case leaves the search loop before a later non-matching entry can
        ' clear it.
        Dim BelegungInVergangenheit As Boolean = False
        Dim iVergleichStr As String
        ' Set when the match comes from the numeric range test rather than from text equality
        ' alone; it selects which Tischrot_violett overload is called.
        Dim istBelegungInFreigabe As Boolean
        Dim i As Integer
        Dim iBtnBreite As Integer
        ' Parsed list entry, parsed label, and the label plus 0.99 as the upper end of the
        ' accepted range.
        Dim st_re_dbl As Double = 0
        Dim st_li_dbl As Double = 0
        Dim st_be_dbl As Double = 0
        Dim ButtonBelegung As Boolean = False

        ' Guest name for the room found by Tischnr_Zimmerauslesen; the marker value
        ' "keindsvorhanden" switches the label to the short "/XX" form.
        Dim ButtonBelegungName As String
        ' Room number from Tischnr_Zimmerauslesen for the trimmed label; 0 means no room, and any
        ' other value is written into the label text.
        Dim intReihenfolge As Long
        Dim j_anz As Integer


        ' Plain Button, created for every matching row but added to the panel only on the
        ' TischButton path.
        Dim ersterTisch As Button  'erster Tisch vom Button
        Dim bto4 As OvalButton
        Dim bto1 As OvalButton
        Dim bto2 As OvalButton
        Dim Komma1 As OvalButton
        Dim Kombutton As Button
        Dim btp4 As OvalButton
        Dim btp1 As OvalButton
        Dim btp3 As OvalButton
        Dim Komma2 As OvalButton
        ' Called with 0 and 13 before the rows of dtButtonsAuslesen are read.
        ' Tische_vernachlaessigt is likewise called first, so alTische_vernachlaessigt is ready
        ' for the in_Vergang check.
        ButtonDataset_erstellen(0, 13)

        'füllt arrayTischeVernachlässigt, um aussortieren zu können
        Tische_vernachlaessigt()
        ' Scans the rows in table order and stops at the first one whose trimmed tag equals obTag.
        For Each cRow In dtButtonsAuslesen.Rows
            ' Per-row flags are cleared so that a row which matches nothing starts out unmatched,
            ' with no room shown.
            ButtonBelegungName = "" 'wird für Zimmerbelegung benötigt
            BelegungInVergangenheit = False
            in_Vergang = False
            ButtonBelegung = False

            intReihenfolge = 0

            ' Only the row tag is trimmed; obTag must be passed without surrounding spaces to
            ' match.
            If Trim(CStr(cRow("ButtonTag"))) = obTag Then
                ersterTisch = New Button
                WinkelButton = CInt(cRow("Winkel"))

                ' Every control created below goes into this one panel.
                P = aktPanel()

                ' A hidden row (Sichtbar not 1) creates nothing, but still ends the sub at the
                ' Exit Sub below.
                If CInt(cRow("Sichtbar")) = 1 Then

                    ' Stored coordinates are multiplied by the resolution factors and rounded by
                    ' CInt, which rounds halves to even. For example, X 101 with factor 1.5 gives
                    ' 151.5, which becomes 152.
                    ButtonX = CInt(CInt(cRow("ButtonX")) * FaktorAufloesungX)
                    ButtonY = CInt(CInt(cRow("buttony")) * FaktorAufloesungY)

                    bez = Trim(CStr(cRow("Bezeichnung")))


                    'prüft, ob ausgewählter Tisch einer belegten Reihe angehört
                    For Each iVergleichStr In alBelegte_Tische

                        ' Both strings are read with the current culture. Double.Parse throws if the
                        ' entry is not a number; a label that is empty or not a number gives NaN, so
                        ' only the text comparison can match it. This runs before a stored "0" label
                        ' is blanked further down.
                        st_re_dbl = Double.Parse(iVergleichStr)
                        If Not Double.TryParse(Trim(bez), st_li_dbl) Then st_li_dbl = Double.NaN
                        ' With label 12 the range is 12 to 12.99, so entries 12, 12.5 and 12.99
                        ' match numerically and 13 does not.
                        st_be_dbl = st_li_dbl + 0.99

                        ' And binds tighter than Or, so this reads as "text equal, or inside the
                        ' range". Text equality alone matters only when the label is not a number
                        ' and st_li_dbl is NaN.
                        If Trim(bez) = iVergleichStr Or st_re_dbl >= st_li_dbl And st_re_dbl <= st_be_dbl Then

                            ' An entry "12" against label "12" passes both tests and therefore
                            ' also counts as a range match. Only a text-only match, which needs a
                            ' non-numeric label, leaves the flag False.
                            If st_re_dbl >= st_li_dbl And st_re_dbl <= st_be_dbl Then
                                istBelegungInFreigabe = True
                            Else
                                istBelegungInFreigabe = False
                            End If


                            ' For operator "10" nothing is set and the loop goes on, so a later
                            ' non-matching entry resets BelegungInVergangenheit to False and the
                            ' entry stays in the list.
                            If aktueller_Bediener <> "10" Then
                                BelegungInVergangenheit = True

                                If istBelegungInFreigabe Then
                                    ' A fractional entry is cut down to its whole table number.
                                    Belegung = Tischrot_violett(CInt(Fix(st_re_dbl)), istBelegungInFreigabe)
                                Else
                                    Belegung = Tischrot_violett(CInt(iVergleichStr))
                                End If


                                istBelegungInFreigabe = False
                                ' The matched entry is taken out of the shared list, so a later
                                ' call for another table cannot match it again. Leaving the loop
                                ' straight away means the changed list is not enumerated further.
                                alBelegte_Tische.Remove(iVergleichStr)
                                Exit For
                            End If

                        Else
                            ' Every non-matching entry clears the flag; it only survives when the
                            ' loop exits through the match above.
                            BelegungInVergangenheit = False
                        End If
                    Next

                    ' in_Vergang ends True as soon as the label equals one entry of
                    ' alTische_vernachlaessigt; entries after the hit are not checked.
                    If BelegungInVergangenheit Then
                        For Each iVergleichStr In alTische_vernachlaessigt
                            If Trim(bez) = iVergleichStr Then
                                in_Vergang = True
                                Exit For
                            Else
                                in_Vergang = False
                            End If
                        Next
                    End If

                    If Trim(bez) = "0" Then  'Buttontext auf leer setzen, wenn 0 aus Datenbank gelesen
                        bez = ""
                    End If

                    If bez <> "" Then 'wenn für den Button keine Bezeichnung vorhanden ist keine Belegung prüfen
                        ' Called only for a non-empty label, so a stored "0" or a blank label
                        ' never shows room data.
                        intReihenfolge = Tischnr_Zimmerauslesen(Trim(bez))

                        If intReihenfolge = 0 Then
                            ButtonBelegung = False
                        Else
                            ButtonBelegung = True
                            ' The name is fetched only for a nonzero room number; the label then
                            ' uses the longer form with a second line.
                            ButtonBelegungName = Tischbelegung_Nameauslesen(intReihenfolge)
                        End If
                        
                    End If

                    ' The trimmed tag becomes Name and Tag of the main button and the stem of
                    ' every comma button's name. It is also the key for Button_enabled and
                    ' Kommatische_verschieben.
                    taste = Trim(CStr(cRow("ButtonTag")))
                    ' Reads Anzahlzusammengelegter_Tische for the tag.
                    j_anz = Anzahlzusammengelegter_Tische(taste)

                    ' Default scaling: width by the horizontal factor, height by the vertical one.
                    ' Both oval paths redo this the other way round, so with SizeW 100, X factor
                    ' 1.5 and Y factor 1.2 the width is 150 here but 120 there.
                    S_W = CInt(CInt(cRow("SizeW")) * FaktorAufloesungX) 'Buttonbreite
                    S_H = CInt(CInt(cRow("SizeH")) * FaktorAufloesungY)
                    colB = CInt(cRow("TischFarbe"))
                    rund = CInt(cRow("TischRund"))
                    MitButton = CInt(cRow("TischButton"))
                    colF = CInt(cRow("TischFarbe2"))
                    colSw = CInt(cRow("Schriftfarbe"))

                    ersterTisch.ForeColor = Color.FromArgb(colSw)

                    Sch_art = Trim(CStr(cRow("Schriftart")))

                    ' The font size follows the horizontal factor; size 10 with factor 1.5 becomes
                    ' 15.
                    s_gr = CSng(CSng(cRow("Schriftgroesse")) * FaktorAufloesungX)

                    ersterTisch.Font = New System.Drawing.Font("" & Sch_art & "", CSng(s_gr), System.Drawing.FontStyle.Regular)

                    ' Number of comma sub-buttons to build. A value of 0 or less makes the For
                    ' loops below run zero times.
                    Kom = CInt(cRow("Tischkomma"))

                    If Button_enabled(taste) Then
                        Kommata_Button = False
                    Else
                        Kommata_Button = True
                    End If

                    ' Round shape: an OvalButton built with 1 as its sixth argument (marked "mit
                    ' text"). Width and height are rescaled with the factors swapped.
                    If rund = 1 Then
                        S_W = CInt(CInt(cRow("SizeW")) * FaktorAufloesungY) 'Buttonbreite
                        S_H = CInt(CInt(cRow("SizeH")) * FaktorAufloesungX)
                        ' Colour choice: a match with Belegung and in_Vergang gives Magenta,
                        ' Belegung without in_Vergang gives Red, a match without Belegung gives
                        ' Farbe_fremdbelegt, and no match gives the row's own colB/colF.
                        If BelegungInVergangenheit Then 'Button ist belegt
                            If Belegung Then
                                If in_Vergang Then
                                    bto1 = New OvalButton(Color.Magenta, Color.Magenta, FarbAngle, S_W, S_H, 1, 0) 'mit text
                                    bto1.SetBounds(ButtonX, ButtonY, S_W, S_H)

                                    ' Label text. With no room it is the bare label. With room 204
                                    ' and a name it reads "5/ZI 204 -" or "5/SG 204 -" and the
                                    ' name on a second line, depending on Zimmernr_istStammgast.
                                    ' With the "keindsvorhanden" name it is only "5/XX 204 -".
                                    If ButtonBelegung = False Then
                                        bto1.text = bez
                                    Else
                                        If ButtonBelegungName = "keindsvorhanden" Then
                                            bto1.text = "" & bez & "/XX " & intReihenfolge & " -"
                                        Else
                                            If Zimmernr_istStammgast(intReihenfolge) = False Then
                                                bto1.text = "" & bez & "/ZI " & intReihenfolge & " -" & Environment.NewLine & "" & ButtonBelegungName & ""
                                            Else
                                                bto1.text = "" & bez & "/SG " & intReihenfolge & " -" & Environment.NewLine & "" & ButtonBelegungName & ""
                                            End If
                                        End If
                                    End If


                                    ' Tag and Name both carry the trimmed tag, the same pair every
                                    ' button of this row is given.
                                    bto1.Tag = CObj(taste)
                                    bto1.Name = taste
                                    ' Matched colours always get black text; only the unmatched
                                    ' oval keeps the row's font colour colSw.
                                    bto1.ForeColor = Color.Black

                                    bto1.Font = New System.Drawing.Font("" & Sch_art & "", CSng(s_gr), System.Drawing.FontStyle.Regular)

                                    If Kommata_Button Then
                                        bto1.Enabled = False
                                    Else
                                        bto1.Enabled = True
                                    End If

                                    P.Controls.Add(bto1)
                                Else
                                    bto4 = New OvalButton(Color.Red, Color.Red, FarbAngle, S_W, S_H, 1, 0) 'mit text
                                    bto4.SetBounds(ButtonX, ButtonY, S_W, S_H)

                                    If ButtonBelegung = False Then
                                        bto4.text = bez
                                    Else
                                        If ButtonBelegungName = "keindsvorhanden" Then
                                            bto4.text = "" & bez & "/XX " & intReihenfolge & " -"
                                        Else
                                            If Zimmernr_istStammgast(intReihenfolge) = False Then
                                                bto4.text = "" & bez & "/ZI " & intReihenfolge & " -" & Environment.NewLine & "" & ButtonBelegungName & ""
                                            Else
                                                bto4.text = "" & bez & "/SG " & intReihenfolge & " -" & Environment.NewLine & "" & ButtonBelegungName & ""
                                            End If
                                        End If
                                    End If

                                    bto4.Tag = CObj(taste)
                                    bto4.Name = taste
                                    bto4.ForeColor = Color.Black

                                    bto4.Font = New System.Drawing.Font("" & Sch_art & "", CSng(s_gr), System.Drawing.FontStyle.Regular)

                                    If Kommata_Button Then
                                        bto4.Enabled = False
                                    Else
                                        bto4.Enabled = True
                                    End If
                                    P.Controls.Add(bto4)

                                End If
                            Else 'Button ist betriebsfremd belegt
                                ' Both oval colours are Farbe_fremdbelegt when the entry matched
                                ' but Tischrot_violett returned False.
                                Dim btX As New OvalButton(Farbe_fremdbelegt, Farbe_fremdbelegt, FarbAngle, S_W, S_H, 1, 0) 'mit Text

                                btX.SetBounds(ButtonX, ButtonY, S_W, S_H)

                                If ButtonBelegung = False Then
                                    btX.text = bez
                                Else
                                    If ButtonBelegungName = "keindsvorhanden" Then
                                        btX.text = "" & bez & "/XX " & intReihenfolge & " -"
                                    Else
                                        If Zimmernr_istStammgast(intReihenfolge) = False Then
                                            btX.text = "" & bez & "/ZI " & intReihenfolge & " -" & Environment.NewLine & "" & ButtonBelegungName & ""
                                        Else
                                            btX.text = "" & bez & "/SG " & intReihenfolge & " -" & Environment.NewLine & "" & ButtonBelegungName & ""
                                        End If
                                    End If
                                End If

                                btX.Tag = CObj(taste)
                                btX.Name = taste
                                btX.ForeColor = Color.Black
                                btX.Font = New System.Drawing.Font("" & Sch_art & "", CSng(s_gr), System.Drawing.FontStyle.Regular)

                                If Kommata_Button Then
                                    btX.Enabled = False
                                Else
                                    btX.Enabled = True
                                End If

                                P.Controls.Add(btX)
                            End If
                        Else
                            ' Unmatched table: the oval uses the row's two stored colours.
                            bto2 = New OvalButton(Color.FromArgb(colB), Color.FromArgb(colF), FarbAngle, S_W, S_H, 1, 0) 'mit Text
                            bto2.SetBounds(ButtonX, ButtonY, S_W, S_H)

                            If ButtonBelegung = False Then
                                bto2.text = bez
                            Else
                                If ButtonBelegungName = "keindsvorhanden" Then
                                    bto2.text = "" & bez & "/XX " & intReihenfolge & " -"
                                Else
                                    If Zimmernr_istStammgast(intReihenfolge) = False Then
                                        bto2.text = "" & bez & "/ZI " & intReihenfolge & " -" & Environment.NewLine & "" & ButtonBelegungName & ""
                                    Else
                                        bto2.text = "" & bez & "/SG " & intReihenfolge & " -" & Environment.NewLine & "" & ButtonBelegungName & ""
                                    End If
                                End If
                            End If

                            bto2.Tag = CObj(taste)
                            bto2.Name = taste
                            bto2.ForeColor = Color.FromArgb(colSw)
                            bto2.Font = New System.Drawing.Font("" & Sch_art & "", CSng(s_gr), System.Drawing.FontStyle.Regular)

                            If Kommata_Button Then
                                bto2.Enabled = False
                            Else
                                bto2.Enabled = True
                            End If
                            P.Controls.Add(bto2)

                        End If

                        ' Builds Kom hidden comma buttons named and tagged "tag,10", "tag,20" and
                        ' so on. Kommatische_verschieben is called after each one, with True on
                        ' the oval paths.
                        For j = 0 To Kom - 1

                            ' The suffix grows by 10 per comma: j = 0 gives ",10" and j = 2 gives
                            ' ",30".
                            i = (j + 1) * 10

                            Komma1 = New OvalButton(Color.FromArgb(colB), Color.FromArgb(colF), FarbAngle, S_W, TischTeilungWidth, 1, 0) 'mit Text
                            ' X offset per comma is S_H + j·TischTeilungWidth + 2·(j+1) from
                            ' ButtonX. With ButtonX 100, S_H 40 and TischTeilungWidth 20, j = 1
                            ' lands at 100+40+20+4 = 164.
                            Komma1.SetBounds((ButtonX + S_H + (TischTeilungWidth * j + (j + 1) * 2)), ButtonY, S_W, S_H)
                            Komma1.text = "," & CStr(i) & ""
                            Komma1.Tag = CObj("" & taste & "," & CStr(i) & "")
                            Komma1.Name = "" & taste & "," & CStr(i) & ""
                            Komma1.ForeColor = Color.FromArgb(colSw)
                            Komma1.Font = New System.Drawing.Font("" & Sch_art & "", CSng(s_gr), System.Drawing.FontStyle.Regular)
                            If Kommata_Button Then
                                Komma1.Enabled = False
                            Else
                                Komma1.Enabled = True
                            End If
                            ' Comma buttons start hidden; nothing in this sub shows them.
                            Komma1.Visible = False
                            P.Controls.Add(Komma1)

                            'Kommatische verschieben. Letzten Tisch nach links verschieben
                            Kommatische_verschieben(P, taste, True)
                        Next
                    Else
                        ' Plain rectangular Button path. It keeps the default scaling from above
                        ' and is the only path here that gets mouse handlers.
                        If MitButton = 1 Then
                            ersterTisch.SetBounds(ButtonX, ButtonY, S_W, S_H)

                            If ButtonBelegung = False Then
                                ersterTisch.Text = bez
                            Else
                                If ButtonBelegungName = "keindsvorhanden" Then
                                    ersterTisch.Text = "" & bez & "/XX " & intReihenfolge & " -"
                                Else
                                    If Zimmernr_istStammgast(intReihenfolge) = False Then
                                        ersterTisch.Text = "" & bez & "/ZI " & intReihenfolge & " -" & Environment.NewLine & "" & ButtonBelegungName & ""
                                    Else
                                        ersterTisch.Text = "" & bez & "/SG " & intReihenfolge & " -" & Environment.NewLine & "" & ButtonBelegungName & ""
                                    End If
                                End If
                            End If

                            ersterTisch.Tag = CObj(taste)
                            ersterTisch.Name = taste


                            ersterTisch.ForeColor = Color.FromArgb(colSw)
                            ersterTisch.Font = New System.Drawing.Font("" & Sch_art & "", CSng(s_gr), System.Drawing.FontStyle.Regular)

                            If BelegungInVergangenheit Then 'wenn Btn belegt dann Farbe nach vergleich in_Vergang eigene oder fremde Belegung
                                If Belegung Then
                                    If in_Vergang Then
                                        ersterTisch.BackColor = Color.Magenta 'eigene Reservierung in Vergangenheit
                                        ersterTisch.ForeColor = Color.Black
                                    Else
                                        ersterTisch.BackColor = Color.Red 'belegung in Vergangenheit 
                                        ersterTisch.ForeColor = Color.Black

                                    End If
                                Else
                                    ' Fore and back colour are both Farbe_fremdbelegt, so the
                                    ' label text takes the button colour.
                                    ersterTisch.BackColor = Farbe_fremdbelegt
                                    ersterTisch.ForeColor = Farbe_fremdbelegt

                                End If
                            Else
                                ' For an unmatched table only the back colour changes; the text
                                ' keeps colSw set just above.
                                ersterTisch.BackColor = Color.FromArgb(colB)
                            End If

                           

                            If Kommata_Button Then
                                ersterTisch.Enabled = False
                            Else
                                ersterTisch.Enabled = True
                            End If

                            ' MouseUp, MouseMove and MouseDown go to the form's Button_* handlers.
                            ' The same three are attached to each plain comma button below, but
                            ' none of the oval buttons gets them in this sub.
                            AddHandler ersterTisch.MouseUp, New MouseEventHandler(AddressOf Me.Button_MouseUp)
                            AddHandler ersterTisch.MouseMove, New MouseEventHandler(AddressOf Me.Button_MouseMove)
                            AddHandler ersterTisch.MouseDown, New MouseEventHandler(AddressOf Me.Button_MouseDown)

                            P.Controls.Add(ersterTisch)

                            'anhängen der Kommata Buttons
                            For j = 0 To Kom - 1
                                Kombutton = New Button

                                i = (j + 1) * 10

                                ' Width is S_W − iBtnBreite, which equals TischTeilungWidth. With
                                ' S_W 80 and TischTeilungWidth 20, iBtnBreite is 60 and each comma
                                ' is 20 wide.
                                iBtnBreite = S_W - TischTeilungWidth

                                ' Commas sit right of the main button with a 2-pixel gap before
                                ' each one. With ButtonX 100 and S_W 80: j = 0 starts at 182 and j
                                ' = 1 at 100+80+4+20 = 204.
                                Kombutton.SetBounds((ButtonX + S_W + 2 * (j + 1) + j * TischTeilungWidth), ButtonY, (S_W - iBtnBreite), S_H)

                                Kombutton.Text = "," & CStr(i) & ""
                                Kombutton.Tag = CObj("" & taste & "," & CStr(i) & "")
                                Kombutton.Name = "" & taste & "," & CStr(i) & ""

                                Kombutton.ForeColor = Color.FromArgb(colSw)
                                Kombutton.Font = New System.Drawing.Font("" & Sch_art & "", CSng(s_gr), System.Drawing.FontStyle.Regular)

                                Kombutton.BackColor = Color.FromArgb(colB)

                                If Kommata_Button Then
                                    Kombutton.Enabled = False
                                Else
                                    Kombutton.Enabled = True
                                End If

                                AddHandler Kombutton.MouseUp, New MouseEventHandler(AddressOf Me.Button_MouseUp)
                                AddHandler Kombutton.MouseMove, New MouseEventHandler(AddressOf Me.Button_MouseMove)
                                AddHandler Kombutton.MouseDown, New MouseEventHandler(AddressOf Me.Button_MouseDown)

                                ' Hidden like the oval commas. Kommatische_verschieben is called
                                ' with False on this path.
                                Kombutton.Visible = False
                                P.Controls.Add(Kombutton)

                                'Kommatische verschieben. Letzten Tisch nach links verschieben
                                Kommatische_verschieben(P, taste, False)
                            Next
                        Else
                            ' Text-less oval path (sixth argument 0, marked "ohne Text"), with
                            ' width and height scaled by swapped factors as in the round path.
                            S_W = CInt(CInt(cRow("SizeW")) * FaktorAufloesungY) 'Buttonbreite
                            S_H = CInt(CInt(cRow("SizeH")) * FaktorAufloesungX)
                            ' The angle is stored on clsRotieren before any button is placed, so
                            ' the "> 90" checks below read this row's angle.
                            clsRotieren.rotWinkel = WinkelButton

                            If BelegungInVergangenheit Then 'Button ist belegt
                                If Belegung Then
                                    If in_Vergang Then

                                        btp1 = New OvalButton(Color.Magenta, Color.Magenta, FarbAngle, S_W, S_H, 0, 0) 'ohne Text
                                        ' For angles above 90 the button is moved left by
                                        ' clsRotieren.ErsterWert. The same check is repeated for
                                        ' each of the four colour cases on this path.
                                        If clsRotieren.rotWinkel > 90 Then
                                            btp1.SetBounds((ButtonX - clsRotieren.ErsterWert), ButtonY, S_W, S_H)
                                        Else
                                            btp1.SetBounds(ButtonX, ButtonY, S_W, S_H)
                                        End If

                                        If ButtonBelegung = False Then
                                            btp1.text = bez
                                        Else
                                            If ButtonBelegungName = "keindsvorhanden" Then
                                                btp1.text = "" & bez & "/XX " & intReihenfolge & " -"
                                            Else
                                                If Zimmernr_istStammgast(intReihenfolge) = False Then
                                                    btp1.text = "" & bez & "/ZI " & intReihenfolge & " -" & Environment.NewLine & "" & ButtonBelegungName & ""
                                                Else
                                                    btp1.text = "" & bez & "/SG " & intReihenfolge & " -" & Environment.NewLine & "" & ButtonBelegungName & ""
                                                End If

                                            End If
                                        End If
                                        btp1.Tag = CObj(taste)
                                        btp1.Name = taste
                                        btp1.ForeColor = Color.Black
                                        btp1.Font = New System.Drawing.Font("" & Sch_art & "", CSng(s_gr), System.Drawing.FontStyle.Regular)
                                        If Kommata_Button Then
                                            btp1.Enabled = False
                                        Else
                                            btp1.Enabled = True
                                        End If

                                        P.Controls.Add(btp1)
                                    Else

                                        btp4 = New OvalButton(Color.Red, Color.Red, FarbAngle, S_W, S_H, 0, 0) 'ohne Text
                                        If clsRotieren.rotWinkel > 90 Then
                                            btp4.SetBounds((ButtonX - clsRotieren.ErsterWert), ButtonY, S_W, S_H)
                                        Else
                                            btp4.SetBounds(ButtonX, ButtonY, S_W, S_H)
                                        End If

                                        If ButtonBelegung = False Then
                                            btp4.text = bez
                                        Else
                                            If ButtonBelegungName = "keindsvorhanden" Then
                                                btp4.text = "" & bez & "/XX " & intReihenfolge & " -"
                                            Else
                                                If Zimmernr_istStammgast(intReihenfolge) = False Then
                                                    btp4.text = "" & bez & "/ZI " & intReihenfolge & " -" & Environment.NewLine & "" & ButtonBelegungName & ""
                                                Else
                                                    btp4.text = "" & bez & "/SG " & intReihenfolge & " -" & Environment.NewLine & "" & ButtonBelegungName & ""
                                                End If

                                            End If
                                        End If

                                        btp4.Tag = CObj(taste)
                                        btp4.Name = taste
                                        btp4.ForeColor = Color.Black

                                        btp4.Font = New System.Drawing.Font("" & Sch_art & "", CSng(s_gr), System.Drawing.FontStyle.Regular)
                                        If Kommata_Button Then
                                            btp4.Enabled = False
                                        Else
                                            btp4.Enabled = True
                                        End If

                                        P.Controls.Add(btp4)
                                    End If
                                Else 'Button ist betriebsfremd belegt
                                    Dim bto5 As New OvalButton(Farbe_fremdbelegt, Farbe_fremdbelegt, FarbAngle, S_W, S_H, 0, 0) 'ohne Text
                                    If clsRotieren.rotWinkel > 90 Then
                                        bto5.SetBounds((ButtonX - clsRotieren.ErsterWert), ButtonY, S_W, S_H)
                                    Else
                                        bto5.SetBounds(ButtonX, ButtonY, S_W, S_H)
                                    End If

                                    If ButtonBelegung = False Then
                                        bto5.text = bez
                                    Else
                                        If ButtonBelegungName = "keindsvorhanden" Then
                                            bto5.text = "" & bez & "/XX " & intReihenfolge & " -"
                                        Else
                                            If Zimmernr_istStammgast(intReihenfolge) = False Then
                                                bto5.text = "" & bez & "/ZI " & intReihenfolge & " -" & Environment.NewLine & "" & ButtonBelegungName & ""
                                            Else
                                                bto5.text = "" & bez & "/SG " & intReihenfolge & " -" & Environment.NewLine & "" & ButtonBelegungName & ""
                                            End If

                                        End If
                                    End If

                                    bto5.Tag = CObj(taste)
                                    bto5.Name = taste
                                    bto5.ForeColor = Color.Black
                                    bto5.Font = New System.Drawing.Font("" & Sch_art & "", CSng(s_gr), System.Drawing.FontStyle.Regular)
                                    If Kommata_Button Then
                                        bto5.Enabled = False
                                    Else
                                        bto5.Enabled = True
                                    End If

                                    P.Controls.Add(bto5)

                                End If
                            Else 'Button ist unbelegt
                                Dim bto6 As New OvalButton(Color.FromArgb(colB), Color.FromArgb(colF), FarbAngle, S_W, S_H, 0, 0) 'ohne Text
                                ' Unmatched text-less table: stored colours, the same angle shift,
                                ' and colSw as font colour.
                                If clsRotieren.rotWinkel > 90 Then
                                    bto6.SetBounds((ButtonX - clsRotieren.ErsterWert), ButtonY, S_W, S_H)
                                Else
                                    bto6.SetBounds(ButtonX, ButtonY, S_W, S_H)
                                End If

                                If ButtonBelegung = False Then
                                    bto6.text = bez
                                Else
                                    If ButtonBelegungName = "keindsvorhanden" Then
                                        bto6.text = "" & bez & "/XX " & intReihenfolge & " -"
                                    Else
                                        If Zimmernr_istStammgast(intReihenfolge) = False Then
                                            bto6.text = "" & bez & "/ZI " & intReihenfolge & " -" & Environment.NewLine & "" & ButtonBelegungName & ""
                                        Else
                                            bto6.text = "" & bez & "/SG " & intReihenfolge & " -" & Environment.NewLine & "" & ButtonBelegungName & ""
                                        End If

                                    End If
                                End If

                                bto6.Tag = CObj(taste)
                                bto6.Name = taste
                                bto6.ForeColor = Color.FromArgb(colSw)
                                bto6.Font = New System.Drawing.Font("" & Sch_art & "", CSng(s_gr), System.Drawing.FontStyle.Regular)

                                If Kommata_Button Then
                                    bto6.Enabled = False
                                Else
                                    bto6.Enabled = True
                                End If

                                P.Controls.Add(bto6)

                            End If

                            For j = 0 To Kom - 1
                                i = (j + 1) * 10
                                ' Angle 0 gives commas constructed with S_W by TischTeilungWidth.
                                ' Any other angle gives square TischTeilungWidth commas. Both then
                                ' get the same bounds and the same hidden state.
                                If WinkelButton = 0 Then
                                    Komma2 = New OvalButton(Color.FromArgb(colB), Color.FromArgb(colF), FarbAngle, S_W, TischTeilungWidth, 0, 0) 'ohne Text
                                    Komma2.SetBounds((ButtonX + S_H + (TischTeilungWidth * j + (j + 1) * 2)), ButtonY, S_W, S_H)
                                    Komma2.text = "," & CStr(i) & ""
                                    Komma2.Tag = CObj("" & taste & "," & CStr(i) & "")
                                    Komma2.Name = "" & taste & "," & CStr(i) & ""
                                    Komma2.ForeColor = Color.FromArgb(colSw)
                                    Komma2.Font = New System.Drawing.Font("" & Sch_art & "", CSng(s_gr), System.Drawing.FontStyle.Regular)
                                    If Kommata_Button Then
                                        Komma2.Enabled = False
                                    Else
                                        Komma2.Enabled = True
                                    End If
                                    Komma2.Visible = False
                                    P.Controls.Add(Komma2)
                                Else
                                    btp3 = New OvalButton(Color.FromArgb(colB), Color.FromArgb(colF), FarbAngle, TischTeilungWidth, TischTeilungWidth, 0, 0) 'ohne Text
                                    btp3.SetBounds((ButtonX + S_H + (TischTeilungWidth * j + (j + 1) * 2)), ButtonY, S_W, S_H)
                                    btp3.text = "," & CStr(i) & ""
                                    btp3.Tag = CObj("" & taste & "," & CStr(i) & "")
                                    btp3.Name = "" & taste & "," & CStr(i) & ""
                                    btp3.ForeColor = Color.FromArgb(colSw)
                                    btp3.Font = New System.Drawing.Font("" & Sch_art & "", CSng(s_gr), System.Drawing.FontStyle.Regular)
                                    If Kommata_Button Then
                                        btp3.Enabled = False
                                    Else
                                        btp3.Enabled = True
                                    End If
                                    btp3.Visible = False
                                    P.Controls.Add(btp3)
                                End If

                                'Kommatische verschieben. Letzten Tisch nach links verschieben
                                Kommatische_verschieben(P, taste, True)
                            Next
                        End If

                    End If
                End If
                ' Reached for the first tag match whether or not the row was visible, so any later
                ' rows with the same tag are never read.
                Exit Sub
            End If
        Next


    End Sub
End Class
