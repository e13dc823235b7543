' Builds the numbered button grids, the side buttons and the occupied-tables mode of the
' table-plan form. Berechnung_der_Zimmerbuttons picks a grid and stores the cell size in
' zButtonWidth and zButtonHeight, which Zimmerbuttons_anlegen then reads, so the first must run
' before the second. Other methods put range buttons and an occupied-tables button in a fixed
' column to the right, and toggle the toolbar between two modes. Controls are found again only by
' name: the prefixes "pnlZ", "zimZ" and "paBT" and the fixed name "btnZiffernblockneu". The
' current mode is kept in btnZiffernblock's text, which switches between two translated strings.
Imports System.Math
Imports System.Collections
Imports System.Runtime.InteropServices
Partial Public Class frmTischplan
    Inherits System.Windows.Forms.Form


    ''' <summary>
    ''' Picks rows and columns from the count and sizes each cell as panel width divided by columns
    ''' and panel height divided by rows. Example: 11 buttons give 4 rows by 3 columns, so with
    ''' bBreite 490 and bHoehe 320 each cell is 490/3 wide and 80 high. With mehrerePanels the grid
    ''' is always 7 by 7, up to 49 buttons per panel.
    ''' </summary>
    Private Sub Berechnung_der_Zimmerbuttons(ByVal bBreite As Int32, ByVal bHoehe As Int32, ByVal bAnzahl As Int32, ByVal aktPanel As Panel, ByVal mehrerePanels As Boolean)
        Dim SpalteBtn As Int32
        Dim ZeileBtn As Int32

        ' On a single panel, counts above 49 match no branch. Rows then stay 0 and
        ' Zimmerbuttons_anlegen creates nothing.
        If mehrerePanels = False Then
            ' One or two buttons share a single row but keep a third of the width, so they do not
            ' stretch across the panel. Zero or negative counts also land here and give no
            ' buttons.
            If bAnzahl <= 2 Then
                ZeileBtn = 1
                SpalteBtn = bAnzahl
                zButtonWidth = bBreite / 3
                zButtonHeight = bHoehe / 3

            ElseIf bAnzahl <= 4 And bAnzahl >= 3 Then
                ZeileBtn = 3
                SpalteBtn = 3

                zButtonWidth = bBreite / 3
                zButtonHeight = bHoehe / 3
            ElseIf bAnzahl <= 6 And bAnzahl >= 5 Then
                ZeileBtn = 3
                SpalteBtn = 3

                zButtonWidth = bBreite / 3
                zButtonHeight = bHoehe / 3
            ElseIf bAnzahl <= 9 And bAnzahl >= 7 Then
                ZeileBtn = 3
                SpalteBtn = 3

                zButtonWidth = bBreite / 3
                zButtonHeight = bHoehe / 3
            ElseIf bAnzahl <= 12 And bAnzahl >= 10 Then
                ZeileBtn = 4
                SpalteBtn = 3

                zButtonWidth = bBreite / 3
                zButtonHeight = bHoehe / 4
            ElseIf bAnzahl <= 16 And bAnzahl >= 13 Then
                ZeileBtn = 4
                SpalteBtn = 4

                zButtonWidth = bBreite / 4
                zButtonHeight = bHoehe / 4
            ElseIf bAnzahl <= 20 And bAnzahl >= 17 Then
                ZeileBtn = 5
                SpalteBtn = 4

                zButtonWidth = bBreite / 4
                zButtonHeight = bHoehe / 5
            ElseIf bAnzahl <= 25 And bAnzahl >= 21 Then
                ZeileBtn = 5
                SpalteBtn = 5

                zButtonWidth = bBreite / 5
                zButtonHeight = bHoehe / 5
            ElseIf bAnzahl <= 30 And bAnzahl >= 26 Then
                ZeileBtn = 6
                SpalteBtn = 5

                zButtonWidth = bBreite / 5
                zButtonHeight = bHoehe / 6
            ElseIf bAnzahl <= 36 And bAnzahl >= 31 Then
                ZeileBtn = 6
                SpalteBtn = 6

                zButtonWidth = bBreite / 6
                zButtonHeight = bHoehe / 6
            ElseIf bAnzahl <= 42 And bAnzahl >= 37 Then
                ZeileBtn = 7
                SpalteBtn = 6

                zButtonWidth = bBreite / 6
                zButtonHeight = bHoehe / 7
            ElseIf bAnzahl <= 49 And bAnzahl >= 43 Then
                ZeileBtn = 7
                SpalteBtn = 7

                zButtonWidth = bBreite / 7
                zButtonHeight = bHoehe / 7
            End If
        Else
            ZeileBtn = 7
            SpalteBtn = 7

            zButtonWidth = bBreite / 7
            zButtonHeight = bHoehe / 7

        End If

        Zimmerbuttons_Anzahl = bAnzahl
        ' Spacing is passed as 0, so buttons in a row touch edge to edge.
        Zimmerbuttons_anlegen(bAnzahl, 0, ZeileBtn, SpalteBtn, aktPanel)
    End Sub


    ''' <summary>
    ''' Creates up to Anzahl buttons row by row, each Tag holding its running 1-based number. The
    ''' counter zaehleZimmerne is shared by all rows: after a VB For loop ends, its counter is one
    ''' past the end value, so the next row's loop resumes at the following number. The whole method
    ''' returns as soon as the counter passes Anzahl.
    ''' </summary>
    Private Sub Zimmerbuttons_anlegen(ByVal Anzahl As Int32, ByVal Abstand As Int32, ByVal Zeile As Int32, ByVal Spalte As Int32, ByVal aktPanel As Panel)
        Dim zb As Button
        Dim zb1 As Button
        Dim neuleft As Int32 = 0
        Dim neuleftpos As Int32 = 0
        Dim anzpos As Int32
        Dim prevbutt As Int32
        Dim endwert As Int32
        Dim zaehleZimmerne As Int32
        For Zeilendurchlauf As Int32 = 0 To Zeile - 1

            ' In the first row, button i lands at Left (i-1)*(width+Abstand) and Top 0.
            If Zeilendurchlauf = 0 Then
                endwert = Spalte
                For zaehleZimmerne = 1 To endwert
                    If zaehleZimmerne > Anzahl Then
                        Exit Sub
                    End If
                    zb = New Button
                    zb.Width = zButtonWidth
                    zb.Height = zButtonHeight
                    zb.Left = zb.Width * (zaehleZimmerne - 1) + Abstand * (zaehleZimmerne - 1)
                    zb.Top = 0
                    zb.Tag = zaehleZimmerne
                    AddHandler zb.MouseDown, AddressOf ZButton_MouseDown
                    AddHandler zb.MouseUp, AddressOf Zimmerbutton_MouseUp

                    aktPanel.Controls.Add(zb)
                Next


            Else
                ' Row Z ends at number Spalte*(Z+1). Example with Spalte 3 and Anzahl 8: row 0
                ' holds 1-3, row 1 holds 4-6, and row 2 starts at 7 and returns at 9.
                endwert = Spalte * (Zeilendurchlauf + 1)
                For zaehleZimmerne = zaehleZimmerne To endwert
                    If zaehleZimmerne > Anzahl Then
                        Exit Sub
                    End If
                    zb1 = New Button

                    ' This reduces to the 1-based column within the row, zaehleZimmerne minus
                    ' Spalte*Zeilendurchlauf. For example, number 5 in row 1 with 3 columns is
                    ' column 2.
                    anzpos = zaehleZimmerne - (Spalte * Zeilendurchlauf) - Zeilendurchlauf + (1 * Zeilendurchlauf)

                    If anzpos = 0 Then
                        zb1.Width = zButtonWidth
                        zb1.Height = zButtonHeight
                        zb1.Left = 0
                        neuleftpos = 0
                        prevbutt = 1


                        zb1.Tag = zaehleZimmerne
                    Else
                        zb1.Width = zButtonWidth
                        zb1.Height = zButtonHeight
                        ' Left follows the running right edge neuleftpos. With Abstand 0, a row's
                        ' buttons land at 0, width and 2*width, matching the first row.
                        zb1.Left = neuleftpos + (Abstand * prevbutt)

                        ' On a row's first button neuleftpos is still 0, so the next left edge
                        ' becomes just this button's width.
                        If neuleftpos = 0 Then
                            neuleftpos = zb1.Width
                        Else
                            neuleftpos = zb1.Left + zb1.Width
                        End If

                        prevbutt += 1
                        zb1.Tag = zaehleZimmerne

                    End If
                    ' Rows stack straight down at multiples of the cell height plus spacing.
                    zb1.Top = zButtonHeight * Zeilendurchlauf + Abstand * Zeilendurchlauf

                    AddHandler zb1.MouseDown, AddressOf ZButton_MouseDown
                    AddHandler zb1.MouseUp, AddressOf Zimmerbutton_MouseUp

                    aktPanel.Controls.Add(zb1)


                Next

            End If
            ' Reset after every row so left-edge tracking starts at the panel edge again.
            neuleftpos = 0
            prevbutt = 1
        Next
    End Sub

    ''' <summary>
    ''' Styles the given button as a pale-green range button in the fixed right-hand column, then
    ''' adds it to the form with a MouseDown handler. The caller supplies its Name and Tag. With
    ''' zweites it sits directly right of the first column at 510*factor + 55*factor + 2, which is
    ''' Left 567 at factor 1.
    ''' </summary>
    Private Sub ZimmerRaum_anlegen(ByVal zb As Button, ByVal bName As String, ByVal bTop As Int32, ByVal bBezAnfang As Double, ByVal bBezEnde As Double, ByVal bBeztag As Integer, ByVal sgBezAnf As String, ByVal sgBezEnde As String, ByVal zweites As Boolean)
        zb.FlatStyle = FlatStyle.Popup

        zb.ForeColor = Color.Black
        zb.BackColor = Color.PaleGreen
        zb.Width = 55 * FaktorAufloesungX
        zb.Height = buttonHeightRaum * FaktorAufloesungY
        If zweites = False Then
            zb.Left = 510 * FaktorAufloesungX
        Else
            zb.Left = CInt(510 * FaktorAufloesungX) + CInt(55 * FaktorAufloesungX) + 2
        End If
        zb.Top = bTop
        zb.Name = bName
        zb.Tag = bBeztag
        Dim aktfont As String
        Dim fontsize As Int32
        Dim Stellen As Int64
        aktfont = "Arial"

        If bBezAnfang < 10 Then
            Stellen = 1
        ElseIf bBezAnfang < 100 Then
            Stellen = 2
        ElseIf bBezAnfang < 1000 Then
            Stellen = 3
        ElseIf bBezAnfang < 10000 Then
            Stellen = 4
        ElseIf bBezAnfang < 100000 Then
            Stellen = 5
        Else
            Stellen = 6
        End If

        If Stellen >= 5 Then
            fontsize = buttonSchriftgrRaum * FaktorAufloesungX
        ElseIf Stellen = 4 Then
            If bBezEnde > 99999 Then
                fontsize = buttonSchriftgrRaum * FaktorAufloesungX
            Else
                fontsize = (buttonSchriftgrRaum + 1) * FaktorAufloesungX
            End If
        ElseIf Stellen = 3 Then
            If bBezEnde > 999999 Then
                fontsize = buttonSchriftgrRaum * FaktorAufloesungX
            ElseIf bBezEnde > 9999 And bBezEnde <= 999999 Then
                fontsize = (buttonSchriftgrRaum + 1) * FaktorAufloesungX
            Else
                fontsize = (buttonSchriftgrRaum + 1) * FaktorAufloesungX
            End If
        ElseIf Stellen = 2 Then
            If bBezEnde > 9999999 Then
                fontsize = buttonSchriftgrRaum * FaktorAufloesungX
            ElseIf bBezEnde > 99999 And bBezEnde <= 9999999 Then
                fontsize = (buttonSchriftgrRaum + 1) * FaktorAufloesungX
            Else
                fontsize = (buttonSchriftgrRaum + 1) * FaktorAufloesungX
            End If
        Else
            If bBezEnde > 99999999 Then
                fontsize = buttonSchriftgrRaum * FaktorAufloesungX
            ElseIf bBezEnde > 999999 And bBezEnde <= 99999999 Then
                fontsize = (buttonSchriftgrRaum + 1) * FaktorAufloesungX
            Else
                fontsize = (buttonSchriftgrRaum + 1) * FaktorAufloesungX
            End If
        End If

        ' The font size applied to the text below comes from this step. Above factor 2 it is the
        ' base size times (factor minus 1); otherwise it is the scaled base rounded, minus 2. A
        ' base of 10 gives 13 at factor 1.5 and 20 at factor 3.
        If FaktorAufloesungX > 2 Then
            fontsize = buttonSchriftgrRaum * (FaktorAufloesungX - 1)
        Else
            fontsize = CInt(buttonSchriftgrRaum * FaktorAufloesungX) - 2
        End If

        ' Both bounds 0 mark the regular-guest button rather than a number range.
        If bBezAnfang = 0 And bBezEnde = 0 Then
            If Stammgast_alphabetisch = True Then

                ' In alphabetical mode the small-factor case drops the minus 2, so a base of 10 at
                ' factor 1.5 gives 15 instead of 13.
                If FaktorAufloesungX > 2 Then
                    fontsize = buttonSchriftgrRaum * (FaktorAufloesungX - 1)
                Else
                    fontsize = buttonSchriftgrRaum * FaktorAufloesungX
                End If

                zb.Font = New Global.System.Drawing.Font("" & aktfont & "", fontsize, System.Drawing.FontStyle.Regular)

                ' With no letter bounds the label falls back to the two-line regular-guest text.
                If sgBezAnf = "" And sgBezEnde = "" Then

                    zb.Text = "Stamm" & Environment.NewLine & "gäste"

                Else


                    zb.Text = "Stammgast " & sgBezAnf & "-" & sgBezEnde & ""

                End If

            Else
                zb.Font = New Global.System.Drawing.Font("" & aktfont & "", fontsize, System.Drawing.FontStyle.Regular)
                zb.Text = "Stamm" & Environment.NewLine & "gäste"

            End If
        Else
            zb.Font = New Global.System.Drawing.Font("" & aktfont & "", fontsize, System.Drawing.FontStyle.Regular)
            ' The Double bounds are concatenated with the current culture's number format, giving
            ' labels such as "ZI  100 - 199".
            zb.Text = "ZI  " & bBezAnfang & " - " & bBezEnde & ""

        End If
        AddHandler zb.MouseDown, AddressOf ZimmerRaum_Mousedown
        zb.Visible = True
        Me.Controls.Add(zb)
    End Sub

    ''' <summary>
    ''' Creates the gold occupied-tables button in the same column positions as ZimmerRaum_anlegen,
    ''' using the same font-size rule. Its fixed Name is how belegteTisch_fokusieren,
    ''' belegteZimmer_fokusieren and Zimmerauswahlbutton_sichtbar find it again.
    ''' </summary>
    Private Sub belegteTische_Raumanlegen(ByVal zb As Button, ByVal bTop As Int32, ByVal zweites As Boolean)
        zb.FlatStyle = FlatStyle.Popup

        zb.ForeColor = Color.Black
        zb.BackColor = Color.Gold
        zb.Width = 55 * FaktorAufloesungX
        zb.Height = buttonHeightRaum * FaktorAufloesungY
        If zweites = False Then
            zb.Left = 510 * FaktorAufloesungX
        Else
            zb.Left = CInt(510 * FaktorAufloesungX) + CInt(55 * FaktorAufloesungX) + 2
        End If

        Dim fontsize As Int32
        If FaktorAufloesungX > 2 Then
            fontsize = buttonSchriftgrRaum * (FaktorAufloesungX - 1)
        Else
            fontsize = CInt(buttonSchriftgrRaum * FaktorAufloesungX) - 2
        End If
        zb.Font = New Global.System.Drawing.Font("Arial", fontsize, System.Drawing.FontStyle.Regular)

        zb.Top = bTop
        zb.Name = "btnZiffernblockneu"
        zb.Tag = "btnZiffernblockneu"
        ' The label is translation 1039, the same text that belegteTische_Mousedown compares
        ' btnZiffernblock against.
        zb.Text = clsTransTischplan.clsTrans.TransText(1039)
        AddHandler zb.MouseDown, AddressOf belegteTische_Mousedown
        zb.Visible = True
        Me.Controls.Add(zb)
    End Sub


    ''' <summary>
    ''' Switches the toolbar between occupied-tables mode (True) and normal mode (False). Nothing
    ''' changes unless a control named btnZiffernblockneu is on the form. True hides the editing
    ''' buttons and puts the forward button in btnZizu's place and the back button one slot to its
    ''' left. Sizes are copied from btnZizu after hiding it; hiding a control does not change its
    ''' bounds.
    ''' </summary>
    Private Sub belegteTisch_fokusieren(ByVal Wert As Boolean)
        For Each aktControl As Control In Me.Controls
            If aktControl.Name = "btnZiffernblockneu" Then

                If Wert = True Then
                    aktControl.BackColor = Color.OrangeRed
                    aktControl.ForeColor = Color.Black
                    btnVerschieben.Visible = False
                    btnAufheben.Visible = False
                    btnTischgestaltung.Visible = False
                    btnRaumgestaltung.Visible = False
                    btnZizu.Visible = False
                    btnSgzu.Visible = False
                    btnbelTischevor.Width = btnZizu.Width
                    btnbelTischevor.Height = btnZizu.Height
                    btnbelTischevor.Left = btnZizu.Left
                    btnbelTischevor.Top = btnZizu.Top
                    btnbelTischezurueck.Width = btnSgzu.Width
                    btnbelTischezurueck.Height = btnSgzu.Height
                    ' Example: with btnZizu at Left 600, width 80 and factor 1, the back button
                    ' gets Left 515.
                    btnbelTischezurueck.Left = btnZizu.Left - btnZizu.Width - CInt(5 * FaktorAufloesungX)
                    btnbelTischezurueck.Top = btnZizu.Top
                    btnbelTischevor.Visible = True
                    btnbelTischezurueck.Visible = True
                Else
                    aktControl.BackColor = Color.Gold
                    aktControl.ForeColor = Color.Black
                    aktControl.Text = "belegte" & Environment.NewLine & "Tische"

                    ' Visibility returns to the permission flags rather than to True, so buttons
                    ' the user may not use stay hidden.
                    btnVerschieben.Visible = btTischverschieben
                    btnAufheben.Visible = btTischverschieben
                    btnTischgestaltung.Visible = btTischgestaltung
                    btnRaumgestaltung.Visible = btRaumgestaltung
                    btnZizu.Visible = btZimmernrzuordnen
                    btnSgzu.Visible = btZimmernrzuordnen
                    btnbelTischevor.Visible = False
                    btnbelTischezurueck.Visible = False
                    ' btnInfo gets the panel colour back, is hidden, and the regular-guest info
                    ' state is cleared.
                    btnInfo.BackColor = Color.FromArgb(0, 78, 152)
                    btnInfo.Visible = False
                    Stammgast_info = False
                End If
            End If
        Next
    End Sub


    ''' <summary>
    ''' Does the same toolbar switch for room mode. True keeps the button gold and positions the
    ''' forward and back buttons but leaves them hidden. False restores things like
    ''' belegteTisch_fokusieren without resetting the label.
    ''' </summary>
    Private Sub belegteZimmer_fokusieren(ByVal Wert As Boolean)
        For Each aktControl As Control In Me.Controls
            If aktControl.Name = "btnZiffernblockneu" Then

                If Wert = True Then
                    aktControl.BackColor = Color.Gold
                    aktControl.ForeColor = Color.Black

                    btnVerschieben.Visible = False
                    btnAufheben.Visible = False
                    btnTischgestaltung.Visible = False
                    btnRaumgestaltung.Visible = False
                    btnZizu.Visible = False
                    btnSgzu.Visible = False
                    btnbelTischevor.Width = btnZizu.Width
                    btnbelTischevor.Height = btnZizu.Height
                    btnbelTischevor.Left = btnZizu.Left
                    btnbelTischevor.Top = btnZizu.Top
                    btnbelTischezurueck.Width = btnSgzu.Width
                    btnbelTischezurueck.Height = btnSgzu.Height
                    btnbelTischezurueck.Left = btnZizu.Left - btnZizu.Width - CInt(5 * FaktorAufloesungX)
                    btnbelTischezurueck.Top = btnZizu.Top
                    btnbelTischevor.Visible = False
                    btnbelTischezurueck.Visible = False
                Else
                    aktControl.BackColor = Color.Gold
                    aktControl.ForeColor = Color.Black


                    btnVerschieben.Visible = btTischverschieben
                    btnAufheben.Visible = btTischverschieben
                    btnTischgestaltung.Visible = btTischgestaltung
                    btnRaumgestaltung.Visible = btRaumgestaltung
                    btnZizu.Visible = btZimmernrzuordnen
                    btnSgzu.Visible = btZimmernrzuordnen
                    btnbelTischevor.Visible = False
                    btnbelTischezurueck.Visible = False
                    btnInfo.BackColor = Color.FromArgb(0, 78, 152)
                    btnInfo.Visible = False
                    Stammgast_info = False
                End If
            End If
        Next
    End Sub


    ''' <summary>
    ''' Toggles occupied-tables mode, reading the current mode from btnZiffernblock.Text:
    ''' translation 1039 means the mode is off. Entering sets the text to translation 1058 and
    ''' leaving sets it back to 1039, so any other code that changes that text also changes the
    ''' mode.
    ''' </summary>
    Private Sub belegteTische_Mousedown(ByVal sender As Object, ByVal e As MouseEventArgs)
        vglZimmeraktiv = False
        Zuordnungsbuttons_zurueckstellen()

        If btnZiffernblock.Text = clsTransTischplan.clsTrans.TransText(1039) Then
            btnName.Visible = True
            lstbPseudotische.Visible = False
            Kommatische_unsichtbar()
            ' Both branches cancel the current action; when Tischzusammenaufheben is set, the
            ' buttons are also disabled.
            If Tischzusammenaufheben = True Then
                cmdAbbrechen_Click(sender, e)
                Buttons_enablen(False)
            Else
                cmdAbbrechen_Click(sender, e)
            End If
            btnAufheben.ForeColor = Color.Aqua
            pnlNummernblock.Left = pnlTisch.Left
            pnlNummernblock.Top = pnlTisch.Top
            ' Clears the decimal-entry state so table-number input starts fresh.
            ErsteNachkommastelle = False
            ZweiteNachkommastelle = False
            Kommabereitsgedrueckt = False
            Nummerneingabe_sperren = False

            btnTEKomma.Enabled = True
            ' The decimal separator follows the culture flag, a point for Kultur_Schweiz and a
            ' comma otherwise, so the input text and the comma button always agree.
            If Kultur_Schweiz = True Then
                txtTischeingabe.Text = "0.00"
                btnTEKomma.Text = "."
            Else
                txtTischeingabe.Text = "0,00"
                btnTEKomma.Text = ","
            End If

            ' When a room was picked, belTische_Aufruf is switched off and back on around hiding
            ' that room's panel.
            If Zimmernrgedrueckt = True Then
                belTische_Aufruf(False)
                AktuellerPanel.Visible = False
                belTische_Aufruf(True)
            End If
            btnZiffernblock.Text = clsTransTischplan.clsTrans.TransText(1058).Trim
            ' Order: mode layout first, then the occupied-table buttons, then
            ' Panel_loeschen(False) shows whichever paBT panel numbered 1 is on the form.
            belegteTisch_fokusieren(True)
            Belegtetischbuttons_erzeugen()
            aktbelegterTischpanel = 1
            Panel_loeschen(False)
            btnInfo.BackColor = Color.FromArgb(0, 78, 152)
            btnInfo.Visible = False
            Stammgast_info = False
            txtTischeingabe.Focus()
        Else

            btnName.Visible = False

            cmdAbbrechen_Click(sender, e)
            ' Leaving the mode removes every paBT panel before the normal layout returns. If a
            ' room was picked, its panel and the info button come back.
            Panel_loeschen(True)
            belegteTisch_fokusieren(False)
            If Zimmernrgedrueckt = True Then
                AktuellerPanel.Visible = True
                belegteZimmer_fokusieren(True)
                btnInfo.Visible = True
            End If
            btnZiffernblock.Text = clsTransTischplan.clsTrans.TransText(1039)
        End If

    End Sub

    ''' <summary>
    ''' Prepares a panel at 490 by 320 scaled, in the panel colour and offset 8 from the corner,
    ''' then empties it, hides it and adds it to the form. The caller must show it.
    ''' </summary>
    Private Sub Panel_anlegen(ByVal aktPanel As Panel, ByVal pnlName As String)


        aktPanel.BorderStyle = BorderStyle.None
        aktPanel.BackColor = Color.FromArgb(0, 78, 152)

        aktPanel.Width = 490 * FaktorAufloesungX
        aktPanel.Height = 320 * FaktorAufloesungY
        aktPanel.Top = 8 * FaktorAufloesungX
        aktPanel.Left = 8 * FaktorAufloesungY
        aktPanel.Name = pnlName
        aktPanel.Visible = False
        aktPanel.Controls.Clear()
        Me.Controls.Add(aktPanel)
    End Sub
    ''' <summary>
    ''' Differs from the two-argument version only by placing the panel at 0,0. The grundPanel value
    ''' does not change the result.
    ''' </summary>
    Private Sub Panel_anlegen(ByVal aktPanel As Panel, ByVal pnlName As String, ByVal grundPanel As Boolean)


        aktPanel.BorderStyle = BorderStyle.None
        aktPanel.BackColor = Color.FromArgb(0, 78, 152)

        aktPanel.Width = 490 * FaktorAufloesungX
        aktPanel.Height = 320 * FaktorAufloesungY
        aktPanel.Top = 0
        aktPanel.Left = 0
        aktPanel.Name = pnlName
        aktPanel.Visible = False
        aktPanel.Controls.Clear()
        Me.Controls.Add(aktPanel)
    End Sub
    ''' <summary>
    ''' Both btPanel_anlegen overloads do exactly what the matching Panel_anlegen overloads do.
    ''' </summary>
    Private Sub btPanel_anlegen(ByVal aktPanel As Panel, ByVal pnlName As String)

        aktPanel.BorderStyle = BorderStyle.None
        aktPanel.BackColor = Color.FromArgb(0, 78, 152)

        aktPanel.Width = 490 * FaktorAufloesungX
        aktPanel.Height = 320 * FaktorAufloesungY
        aktPanel.Top = 8 * FaktorAufloesungX
        aktPanel.Left = 8 * FaktorAufloesungY
        aktPanel.Name = pnlName
        aktPanel.Visible = False
        aktPanel.Controls.Clear()
        Me.Controls.Add(aktPanel)
    End Sub
    Private Sub btPanel_anlegen(ByVal aktPanel As Panel, ByVal pnlName As String, ByVal grundPanel As Boolean)

        aktPanel.BorderStyle = BorderStyle.None
        aktPanel.BackColor = Color.FromArgb(0, 78, 152)

        aktPanel.Width = 490 * FaktorAufloesungX
        aktPanel.Height = 320 * FaktorAufloesungY
        aktPanel.Top = 0
        aktPanel.Left = 0
        aktPanel.Name = pnlName
        aktPanel.Visible = False
        aktPanel.Controls.Clear()
        Me.Controls.Add(aktPanel)
    End Sub

    ''' <summary>
    ''' Removes the grid panels (prefix pnlZ, children cleared first) and the zimZ controls. It
    ''' walks the collection backwards so that removing item i does not shift items not yet visited.
    ''' </summary>
    Private Sub Panel_loeschen()

        For i As Int32 = Me.Controls.Count - 1 To 0 Step -1
            Dim aktcontrol As Control = Me.Controls(i)
            If IsNothing(aktcontrol) Then
                Continue For
            End If
            ' Every control on the form needs a name of at least four characters; a shorter name
            ' makes Substring throw ArgumentOutOfRangeException.
            If aktcontrol.Name.Substring(0, 4) = "pnlZ" Then
                aktcontrol.Controls.Clear()
                Me.Controls.Remove(aktcontrol)
            ElseIf aktcontrol.Name.Substring(0, 4) = "zimZ" Then
                Me.Controls.Remove(aktcontrol)
            End If
        Next


    End Sub
    ''' <summary>
    ''' With False, it brings to front and shows the paBT panel whose suffix parses to 1, such as
    ''' "paBT1" or "paBT 1". With True, it removes paBT panels, calling itself after each removal to
    ''' rescan the changed collection until none are left.
    ''' </summary>
    Private Sub Panel_loeschen(ByVal Wert As Boolean)
        For Each aktcontrol As Control In Me.Controls
            If IsNothing(aktcontrol) Then
                Continue For
            End If
            If aktcontrol.Name.Substring(0, 4) = "paBT" Then
                If Wert = False Then
                    ' The text after the prefix must be numeric, or CInt throws
                    ' InvalidCastException.
                    If CInt(Trim(aktcontrol.Name.Substring(4))) = 1 Then
                        aktbelegterTischpanel = 1
                        aktcontrol.BringToFront()
                        aktcontrol.Visible = True
                    End If
                Else
                    Me.Controls.Remove(aktcontrol)
                    Panel_loeschen(True)
                End If

            End If
        Next


    End Sub
    ''' <summary>
    ''' Makes the pNr-th panel in alAktPanel (1-based) current and visible, after hiding the
    ''' previous one and calling Panel_unsichtbar. pNr 2 picks the second panel. A pNr of 0 or above
    ''' the count ends on the last panel, and an empty list reshows the previous panel.
    ''' </summary>
    Private Sub Panel_auslesen(ByVal pNr As Int32)
        Dim aktPanel As Panel
        Dim aktPosition As Int32 = 1
        AktuellerPanel.Visible = False
        Panel_unsichtbar()
        For Each aktPanel In alAktPanel
            AktuellerPanel = aktPanel
            If aktPosition = pNr Then
                Exit For
            Else
                aktPosition += 1
            End If
        Next
        AktuellerPanel.BringToFront()
        AktuellerPanel.Visible = True

    End Sub
    ''' <summary>
    ''' Shows or hides the zimZ controls and btnZiffernblockneu together. Wert False hides them and
    ''' Gleich shows them in place. Otherwise they move 31*factorY down (Plus) or up and are shown.
    ''' Shifts add up over repeated calls; at factor 1.5, CInt rounds 46.5 to 46 pixels.
    ''' </summary>
    Private Sub Zimmerauswahlbutton_sichtbar(ByVal Wert As Boolean, ByVal Plus As Boolean, ByVal Gleich As Boolean)
        For Each aktControl As Control In Me.Controls

            If aktControl.Name.Substring(0, 4) = "zimZ" Then
                If Wert = False Then
                    aktControl.Visible = False
                Else
                    If Gleich = True Then
                        aktControl.Visible = True
                    Else
                        If Plus = True Then
                            aktControl.Top = aktControl.Top + CInt(31 * FaktorAufloesungY)
                            aktControl.Visible = True

                        Else
                            aktControl.Top = aktControl.Top - CInt(31 * FaktorAufloesungY)
                            aktControl.Visible = True

                        End If
                    End If


                End If
            ElseIf aktControl.Name = "btnZiffernblockneu" Then
                If Wert = False Then
                    aktControl.Visible = False
                Else
                    If Gleich = True Then
                        aktControl.Visible = True
                    Else
                        If Plus = True Then
                            aktControl.Top = aktControl.Top + CInt(31 * FaktorAufloesungY)
                            aktControl.Visible = True

                        Else
                            aktControl.Top = aktControl.Top - CInt(31 * FaktorAufloesungY)
                            aktControl.Visible = True
                        End If
                    End If


                End If
            End If

        Next

    End Sub


End Class
