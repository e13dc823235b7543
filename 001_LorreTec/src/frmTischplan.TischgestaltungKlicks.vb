' Click, key and focus handlers on the form that switch it between editing modes by setting shared
' form fields such as Buttons_verschieben, Buttons_erzeugen, Loeschen, Einfaerben_beginn or
' Tischzusammenaufheben. They also recolour pnlTisch and pnlRaum and toggle the group boxes.
' cmdAbbrechen_Click is the common reset: most handlers call it, or Einstellungen_zurueckstellen,
' before raising their own flag. Tischgestaltung_nichtschliessen and Zimmerzuordnung_bleibt let a
' caller keep pnlTisch open or keep Zimmerzuordnungaufheben set through that reset. Opening
' pnlTisch or pnlRaum requires creating the file TPG0001.bew in
' clsKassenverzeichnis.aktKassenverzeichnis, and the reset deletes it again when this form created
' it.
Imports System.Windows.Forms
Imports System.Environment
Imports System.Data.OleDb
Imports clsTransTischplan

Partial Public Class frmTischplan
    Inherits System.Windows.Forms.Form
#Disable Warning BC42105 ' Funktionspfad gibt nicht für alle Codepfade einen Wert zurück.
#Disable Warning BC42105 ' Funktionspfad gibt nicht für alle Codepfade einen Wert zurück.
#Disable Warning BC42105 ' Funktionspfad gibt nicht für alle Codepfade einen Wert zurück.
#Disable Warning BC42105 ' Funktionspfad gibt nicht für alle Codepfade einen Wert zurück.
#Disable Warning BC42105 ' Funktionspfad gibt nicht für alle Codepfade einen Wert zurück.
#Disable Warning BC42105 ' Funktionspfad gibt nicht für alle Codepfade einen Wert zurück.
#Disable Warning BC42105 ' Funktionspfad gibt nicht für alle Codepfade einen Wert zurück.
#Disable Warning BC42105 ' Funktionspfad gibt nicht für alle Codepfade einen Wert zurück.
#Disable Warning BC42105 ' Funktionspfad gibt nicht für alle Codepfade einen Wert zurück.
#Disable Warning BC42105 ' Funktionspfad gibt nicht für alle Codepfade einen Wert zurück.

    ''' <summary>
    ''' Enters move mode. Buttons_enablen(False) and then Buttons_enablen(True) run around the lines
    ''' that set both move flags, so the second call sees them set.
    ''' </summary>
    Private Sub btnVerschieben_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnVerschieben.Click

        Dim objMessageFehler As frmMessagebox

        Try
            Zuordnungsbuttons_zurueckstellen()
            ' Cleared first so a value left over from earlier cannot reach the reset. It becomes
            ' True only while pnlTisch is visible, which makes cmdAbbrechen_Click leave pnlTisch
            ' open.
            Tischgestaltung_nichtschliessen = False
            If pnlTisch.Visible = True Then Tischgestaltung_nichtschliessen = True
            ' cmdAbbrechen_Click clears Buttons_verschieben and buttonVerschieben. It must run
            ' before they are set below, or move mode would be switched off again at once.
            cmdAbbrechen_Click(sender, e)
            Tischgestaltung_nichtschliessen = False

            ButtonDataset_erstellen(Aktueller_Raum, 1)
            Buttons_enablen(False)
            Buttons_verschieben = True
            buttonVerschieben = True
            Buttons_enablen(True)
            pnlRaum.BackColor = Color.FromKnownColor(KnownColor.InactiveCaptionText)
            pnlTisch.BackColor = Color.FromKnownColor(KnownColor.InactiveCaptionText)
            Groupbox1_bearbeiten(False)
            Groupbox2_bearbeiten(False)
            Groupbox3_bearbeiten(False)
            Loeschen = False
            Raum_Loeschen = False
            ' btnAufheben_Click tests for exactly this OrangeRed. If that button is pressed next
            ' while pnlTisch is hidden, it only turns back to Aqua and leaves without entering its
            ' own mode.
            btnAufheben.ForeColor = Color.FromKnownColor(KnownColor.OrangeRed)

        Catch ex As Exception

            ' Both branches show a frmMessagebox made of translated text plus the exception
            ' message, report "Fehler" through Tischnummer_uebergeben and close the form. Only the
            ' Datenbank_nichtgefunden branch also clears that flag.
            If Datenbank_nichtgefunden Then
                objMessageFehler = New frmMessagebox( _
                                                      clsTrans.TransText(1500) & ex.Message & "!", _
                                                      clsTrans.TransText(1058).Trim, 2, 1)
                objMessageFehler.ShowDialog()
                Tischnummer_uebergeben("Fehler")
                Datenbank_nichtgefunden = False
                Me.Close()
            Else
                objMessageFehler = New frmMessagebox( _
                                                      clsTrans.TransText(1501) & ex.Message & "!", _
                                                      clsTrans.TransText(1058).Trim, 2, 1)
                objMessageFehler.ShowDialog()
                Tischnummer_uebergeben("Fehler")
                Me.Close()
            End If
        End Try
    End Sub


    ''' <summary>
    ''' Creates ordinary buttons. It differs from btnRunderButton_Click only in the flag it sets and
    ''' the argument False to rdButtons_bearbeiten. The 25 x 25 defaults match the lower bound that
    ''' txtLaenge_LostFocus enforces while chkBezeichnung is unchecked.
    ''' </summary>
    Private Sub btnErzeugen_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnErzeugen.Click
        Einstellungen_zurueckstellen()
        Zusatzelemente_disablen()
        Buttons_erzeugen = True
        rdButtons_bearbeiten(False)
        ' If the box was checked, unchecking it raises chkBezeichnung_CheckedChanged. That handler
        ' also writes 25 into the size boxes and into buttonMindestWidth/Height.
        chkBezeichnung.Checked = False
        chkBezeichnung.Enabled = True
        txtLaenge.Enabled = True
        txtHoehe.Enabled = True
        txtLaenge.Text = "25"
        txtHoehe.Text = "25"
        pnlTisch.BackColor = Color.FromKnownColor(KnownColor.InactiveCaptionText)
        Groupbox3_bearbeiten(False)
        Loeschen = False
    End Sub

    ''' <summary>
    ''' Same steps as btnErzeugen_Click, but it sets Runden_Button_erzeugen and passes True to
    ''' rdButtons_bearbeiten.
    ''' </summary>
    Private Sub btnRunderButton_Click(sender As Object, e As EventArgs) Handles btnRunderButton.Click
        Einstellungen_zurueckstellen()
        Zusatzelemente_disablen()
        Runden_Button_erzeugen = True
        rdButtons_bearbeiten(True)
        chkBezeichnung.Checked = False
        chkBezeichnung.Enabled = True
        txtLaenge.Enabled = True
        txtHoehe.Enabled = True
        txtLaenge.Text = "25"
        txtHoehe.Text = "25"
        pnlTisch.BackColor = Color.FromKnownColor(KnownColor.InactiveCaptionText)
        Groupbox3_bearbeiten(False)
        Loeschen = False
    End Sub

    ''' <summary>
    ''' The size fields go back to 25 before the reset. These are the same defaults
    ''' cmdAbbrechen_Click writes at its end.
    ''' </summary>
    Private Sub btnVeraendern_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnVeraendern.Click
        clsMaximieren.Tischlaenge = 25
        clsMaximieren.Tischhoehe = 25
        buttonMindestWidth = 25
        buttonMindestHeight = 25
        Einstellungen_zurueckstellen(True)
        Buttons_veraendern = True
        buttonVeraendern = True
        pnlTisch.BackColor = Color.FromKnownColor(KnownColor.InactiveCaptionText)
        Groupbox3_bearbeiten(False)
        Loeschen = False
    End Sub

    ''' <summary>
    ''' Central reset, called directly by most other handlers. Two guards change its effect:
    ''' Zimmerzuordnung_bleibt keeps Zimmerzuordnungaufheben, and Tischgestaltung_nichtschliessen
    ''' keeps pnlTisch and btnKommatische visible and skips the file deletion. pnlRaum is hidden in
    ''' every case.
    ''' </summary>
    Private Sub cmdAbbrechen_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdAbbrechen.Click

        ' btnAufheben goes back to Aqua only while pnlTisch is visible. Otherwise its colour,
        ' possibly OrangeRed, survives the reset, and btnAufheben_Click relies on that.
        If pnlTisch.Visible = True Then btnAufheben.ForeColor = Color.Aqua

        ' Runs before Komma_Tischname may be emptied below, so the tables for the current name are
        ' hidden.
        Kommatische_sichtbar(Komma_Tischname, False)

        buttonVerschieben = False
        Buttons_verschieben = False
        Tischzusammenaufheben = False

        If Not Zimmerzuordnung_bleibt Then
            Zimmerzuordnungaufheben = False
        End If
        TeilungsTischnummer = 0

        Buttons_erzeugen = False
        Buttons_veraendern = False
        ' Komma_Tischname survives a reset only when btnKommatische_Click set Tisch_Komma.
        ' Tisch_Komma is cleared on the next line, so the name survives just one reset.
        ' Kommatisch_sichtbar is set False further down in any case.
        If Tisch_Komma = False Then
            Kommatisch_sichtbar = False
            Komma_Tischname = ""
        End If
        Tisch_Komma = False
        buttonVeraendern = False
        buttonVerschieben = False
        Buttons_verschieben = False
        lblAnlegen = False
        lblVerschieben = False
        lblLoeschen = False
        Runden_Button_erzeugen = False
        ButtonAussehen = False
        btnVerschieben.Text = "Verschieben"
        rdButtons_bearbeiten(True)

        chkBezeichnung.Checked = False
        chkBezeichnung.Enabled = False

        Loeschen = False
        Einfaerben = False
        Einfaerben_beginn = False
        Tischnummer = False

        ' The colour labels go back to the default colour and are disabled. btnFarbauswahl_Click,
        ' btnTischnummer_Click and btnAufheben_Click enable them again.
        ZweiFarbenVerwenden = False
        Me.lblZweiteFarbe.BackColor = Control.DefaultBackColor
        Me.lblAktuelleFarbe.BackColor = Control.DefaultBackColor
        lblZweiteFarbe.Enabled = False
        lblAktuelleFarbe.Enabled = False


        Raum_Loeschen = False
        pnlRaum.BackColor = Color.FromKnownColor(KnownColor.InactiveCaptionText)
        pnlTisch.BackColor = Color.FromKnownColor(KnownColor.InactiveCaptionText)
        Groupbox1_bearbeiten(False)
        Groupbox2_bearbeiten(False)
        Groupbox3_bearbeiten(False)
        Raumumbenennen = False
        ' The empty Then branch is the guarded case. Otherwise pnlTisch is hidden and, if this
        ' form created the file, it is deleted. The open handlers refuse to open a panel while
        ' that file exists.
        If Tischgestaltung_nichtschliessen Then
        Else
            pnlTisch.Visible = False
            btnKommatische.Visible = False
            If Tischdatei_erstellt Then
                Tischdatei_erstellt = False
                clsDateibearbeiten.Datei_loeschen()
            End If
        End If

        ' Unlike pnlTisch this panel is not guarded, so any handler that calls the reset also
        ' closes pnlRaum.
        pnlRaum.Visible = False


        pnlNummernblock.Visible = False
        lstbPseudotische.Visible = False
        lstbZimmerzuordnung.Visible = False
        ErsteNachkommastelle = False
        ZweiteNachkommastelle = False
        Kommabereitsgedrueckt = False
        Nummerneingabe_sperren = False
        btnTEKomma.Enabled = True
        ' Kultur_Schweiz picks the decimal separator for the zero display: "0.00" when set, "0,00"
        ' otherwise.
        If Kultur_Schweiz Then
            txtTischeingabe.Text = "0.00"
        Else
            txtTischeingabe.Text = "0,00"
        End If
        txtLaenge.Text = ""
        txtHoehe.Text = ""
        txtLaenge.Enabled = False
        txtHoehe.Enabled = False
        Kommatisch_sichtbar = False
        Winkel = False
        txtWinkel.Text = ""
        txtWinkel.Enabled = False
        chkFett.Checked = False
        chkFett.Enabled = False
        chkTextdrehen.Checked = False
        chkTextdrehen.Enabled = False
        chkKursiv.Checked = False
        chkKursiv.Enabled = False
        txtText.Text = ""
        txtText.Enabled = False
        pbAnlegen = False
        pbLoeschen = False
        pbVeraendern = False
        pbVerschieben = False

        Tisch_nichtzusammengelegt = False

        Raum_Bitmap_umstellen(True)
        ' The same 25 defaults as in btnVeraendern_Click, so the next create or change mode starts
        ' from equal minimum sizes.
        buttonMindestWidth = 25
        buttonMindestHeight = 25
        clsMaximieren.Tischlaenge = 25
        clsMaximieren.Tischhoehe = 25
        ' Cleared at the end, so the guard lasts for one call only. A caller must set it right
        ' before calling, as btnVerschieben_Click does.
        Tischgestaltung_nichtschliessen = False

        Zimmerauf_Tischzuordnen = False
        nurStammgaeste_anzeigen = False
        Zusatzelemente_disablen()
        txtTischeingabe.Focus()
    End Sub

    ''' <summary>
    ''' ButtonAussehen False is also what cmdAbbrechen_Click restores, so this option is the state
    ''' after every reset.
    ''' </summary>
    Private Sub rbNormal_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles rbNormal.Click
        ButtonAussehen = False
    End Sub

    Private Sub rbFlach_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles rbFlach.Click
        ButtonAussehen = True
    End Sub

    ''' <summary>
    ''' While checked, txtLaenge_LostFocus accepts widths down to 3. Unchecking returns everything
    ''' to the 25 minimum, because the unchecked path raises any smaller value to 25.
    ''' </summary>
    Private Sub chkBezeichnung_CheckedChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles chkBezeichnung.CheckedChanged


        If chkBezeichnung.Checked Then
            Zusatzelement = True
        Else
            Zusatzelement = False
            txtLaenge.Text = "25"
            txtHoehe.Text = "25"
            buttonMindestWidth = 25
            buttonMindestHeight = 25
        End If
    End Sub

    ''' <summary>
    ''' Delete mode. It is the only handler here that passes True to Groupbox3_bearbeiten; the
    ''' others pass False.
    ''' </summary>
    Private Sub cmdLoeschen_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdLoeschen.Click
        Einstellungen_zurueckstellen(True)
        Loeschen = True
        Groupbox3_bearbeiten(True)
    End Sub

    ''' <summary>
    ''' Colour mode. It enables both colour labels, which cmdAbbrechen_Click disables.
    ''' </summary>
    Private Sub btnFarbauswahl_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnFarbauswahl.Click
        Einstellungen_zurueckstellen(True)
        Einfaerben_beginn = True
        lblAktuelleFarbe.Enabled = True
        lblZweiteFarbe.Enabled = True
        pnlTisch.BackColor = Color.FromKnownColor(KnownColor.InactiveCaptionText)
        Groupbox3_bearbeiten(False)
        Loeschen = False
    End Sub

    ''' <summary>
    ''' Opens frmProperty next to this form with offsets scaled by clsFaktor, using other offsets
    ''' when clsMaximieren.POSmax is set. With FaktorX 1.5 and POSmax False, Left = Me.Left + 621.
    ''' intFarbe equals Color.Yellow.ToArgb. This label calls Show_TischplanFarbzuordnung2.
    ''' </summary>
    Private Sub lblZweiteFarbe_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles lblZweiteFarbe.Click
        Dim obj As New frmProperty
        Dim intFarbe As Integer
        intFarbe = Color.FromArgb(Color.Yellow.ToArgb).ToArgb
        If clsMaximieren.POSmax = False Then
            obj.Left = Me.Left + CInt(414 * clsFaktor.FaktorX)
            obj.Top = Me.Top + CInt(153 * clsFaktor.FaktorY)
        Else
            obj.Left = Me.Left + CInt(411 * clsFaktor.FaktorX)
            obj.Top = Me.Top + CInt(134 * clsFaktor.FaktorY)
        End If
        obj.Show_TischplanFarbzuordnung2(intFarbe)
    End Sub

    ''' <summary>
    ''' Same placement and starting colour as lblZweiteFarbe_Click, but it calls
    ''' Show_TischplanFarbzuordnung.
    ''' </summary>
    Private Sub lblAktuelleFarbe_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles lblAktuelleFarbe.Click
        Dim obj As New frmProperty
        Dim intFarbe As Integer
        intFarbe = Color.FromArgb(Color.Yellow.ToArgb).ToArgb
        If clsMaximieren.POSmax = False Then
            obj.Left = Me.Left + CInt(414 * clsFaktor.FaktorX)
            obj.Top = Me.Top + CInt(153 * clsFaktor.FaktorY)
        Else
            obj.Left = Me.Left + CInt(411 * clsFaktor.FaktorX)
            obj.Top = Me.Top + CInt(134 * clsFaktor.FaktorY)
        End If
        obj.Show_TischplanFarbzuordnung(intFarbe)
    End Sub

    ''' <summary>
    ''' Table-number mode. Like btnAufheben_Click, it uses NurButtons_enablen and enables both
    ''' colour labels.
    ''' </summary>
    Private Sub btnTischnummer_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnTischnummer.Click


        Einstellungen_zurueckstellen()
        Zusatzelemente_disablen()
        Tischnummer = True
        NurButtons_enablen()
        lblAktuelleFarbe.Enabled = True
        lblZweiteFarbe.Enabled = True
        pnlTisch.BackColor = Color.FromKnownColor(KnownColor.InactiveCaptionText)
        Groupbox3_bearbeiten(False)
        Loeschen = False

    End Sub

    ''' <summary>
    ''' Adds one room button at the first free room number, saves it through NeuenRaum_speichern and
    ''' marks it as current. Any exception, including a RaumNummer value CInt cannot read, goes to
    ''' the error path that closes the form.
    ''' </summary>
    Private Sub btnRaumanlegen_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnRaumanlegen.Click

        Dim sngobjTags As Integer
        Dim intButtontop As Integer = 25
        Dim Runde As Integer = 1
        Dim newButton_raum1 As Button = New Button
        Dim Raumnummer As Integer = 1
        Try
            btnHauptraum.Visible = False
            pnlRaum.Left = pnlRaumL
            pnlRaum.Top = pnlRaumT

            sngobjTags = dtRaumAuslesen.Rows.Count

            ' More than 9 rooms gives smaller buttons: height 20, font size 6, step 12 instead of
            ' 30, 8 and 16.
            If sngobjTags > 9 Then
                buttonHeightRaum = 20
                buttonSchriftgrRaum = 6
                topDownRaum = 12
            Else
                buttonHeightRaum = 30
                buttonSchriftgrRaum = 8
                topDownRaum = 16
            End If

            ' With more than 12 rooms nothing is added.
            If sngobjTags > 12 Then
                Exit Sub
            End If
            ' An even count is raised to the next odd number before the combined limit. For
            ' example, 10 rooms count as 11: with AnzahlangelegterZimmer 4 the sum is 15 > 14 and
            ' the handler exits, with 3 it is 14 and continues. When AnzahlangelegterZimmer is 0
            ' that check is skipped.
            If sngobjTags Mod 2 = 0 Then
                sngobjTags = sngobjTags + 1
            End If
            If AnzahlangelegterZimmer <> 0 Then
                If sngobjTags + AnzahlangelegterZimmer > 14 Then
                    Exit Sub
                End If
            End If

            Einstellungen_zurueckstellen()


            pnlRaum.BackColor = Color.FromKnownColor(KnownColor.InactiveCaptionText)

            Groupbox1_bearbeiten(False)

            Raum_Loeschen = False
            Zimmerauswahlbutton_sichtbar(False, False, False)

            'd.h. alle Räume werden durchgezählt und geprüft, ob die Nummer schon belegt ist.
            'bei lückenlosen Nummern wird  dann die nächsthöhere Nummer eingesetzt.
            Dim intRaumnummer As Integer = 0
            Dim blRaumnummerbelegt As Boolean = False

            For Raumnummer = 1 To dtRaumAuslesen.Rows.Count
                blRaumnummerbelegt = False
                For Each cRow As DataRow In dtRaumAuslesen.Rows
                    If Raumnummer = CInt(Trim(cRow("RaumNummer"))) Then
                        blRaumnummerbelegt = True
                        Exit For
                    End If
                Next
                If blRaumnummerbelegt = False Then
                    intRaumnummer = Raumnummer
                    Exit For
                End If
            Next

            ' Vertical position = 25 + 26 per existing room; with 3 rooms the top is 103.
            For Each cRow As DataRow In dtRaumAuslesen.Rows
                intButtontop = intButtontop + 26
            Next

            Dim newTag As Integer
            Dim newTagzahl As Integer

            newTag = intRaumnummer
            ' newTagzahl is always Count + 1, even when newTag fills a gap, and both values go to
            ' NeuenRaum_speichern.
            newTagzahl = dtRaumAuslesen.Rows.Count + 1
            If newTag = 0 Then newTag = newTagzahl
            Dim newbutton_leftvalue As Integer = 450
            Dim newbutton_topvalue As Integer = intButtontop
            ' The left position 450 is not scaled. Width 55 and height (20 or 30) are scaled by
            ' FaktorAufloesungX/Y.
            Dim newbutton_width As Integer = CInt(55 * FaktorAufloesungX)
            Dim newbutton_height As Integer = CInt(buttonHeightRaum * FaktorAufloesungY)
            If newTag = 0 Then newTag = 1
            newButton_raum1.SetBounds(newbutton_leftvalue, newbutton_topvalue, newbutton_width, newbutton_height)
            newButton_raum1.Text = ""
            newButton_raum1.Tag = newTag
            newButton_raum1.BackColor = Color.Green
            Dim x As Integer = Color.FromArgb(Color.Green.ToArgb).ToArgb
            Dim y As Integer = Color.FromArgb(Color.Yellow.ToArgb).ToArgb
            ' Room buttons are recognised by the first four characters "Raum" of their name
            ' together with their Tag. The loop below and btnRaumloeschen_Click depend on this
            ' name.
            newButton_raum1.Name = "Raum" & newTag & ""
            newButton_raum1.Font = New System.Drawing.Font("Arial", 9.75!, FontStyle.Regular)
            AddHandler newButton_raum1.MouseDown, AddressOf Raum_MouseDown
            Controls.Add(newButton_raum1)
            ' x and y are the ARGB values of green and yellow, the same colours recorded below as
            ' origRaumBackcolor and origRaumForecolor.
            NeuenRaum_speichern(newTag, "", x, y, newTagzahl)
            Tischplan_geaendert = True
            GleicherRaum = newTag

            ' Hides the panels and shows only the one returned by aktPanel.
            Panel_unsichtbar()
            Dim pnl As Panel
            pnl = aktPanel()
            pnl.Visible = True


            ' The parity of the room count decides which Zimmerauswahlbutton_sichtbar variant is
            ' used: even gives (True, False, True), odd gives (True, True, False).
            Dim intAnzahlRaueme As Integer
            intAnzahlRaueme = dtRaumAuslesen.Rows.Count
            If intAnzahlRaueme Mod 2 = 0 Then
                Zimmerauswahlbutton_sichtbar(True, False, True)
            Else
                Zimmerauswahlbutton_sichtbar(True, True, False)
            End If
            origRaumBackcolor = Color.Green
            origRaumForecolor = Color.Yellow
            origRaumnummer = newTag

            If Raumnummern_eingeschraenkt Then
                Zimmer_disablen()
                CreateRaum(True)
            End If

            ' Marks the new room white on black. Buttons whose names start with "zimZ" are reset
            ' to pale green.
            For Each obj As Control In Controls

                If TypeOf obj Is System.Windows.Forms.Button Then

                    If obj.Name.Substring(0, 4) = "Raum" Then
                        If CInt(obj.Tag) = newTag Then
                            obj.BackColor = Color.White
                            obj.ForeColor = Color.Black
                        End If

                    ElseIf obj.Name.Substring(0, 4) = "zimZ" Then
                        obj.BackColor = Color.PaleGreen
                        obj.ForeColor = Color.Black
                    End If

                End If
            Next

        Catch ex As Exception

            If Datenbank_nichtgefunden Then
                Dim objMessageFehlerRaum As frmMessagebox = New frmMessagebox( _
                                                      clsTrans.TransText(1500) & ex.Message & "!", _
                                                      clsTrans.TransText(1058).Trim, 2, 1)
                objMessageFehlerRaum.ShowDialog()
                Tischnummer_uebergeben("Fehler")
                Datenbank_nichtgefunden = False
                Me.Close()
            Else
                Dim objMessageFehlerRaum As frmMessagebox = New frmMessagebox( _
                                                      clsTrans.TransText(1501) & ex.Message & "!", _
                                                      clsTrans.TransText(1058).Trim, 2, 1)
                objMessageFehlerRaum.ShowDialog()
                Tischnummer_uebergeben("Fehler")
                Me.Close()
            End If

        End Try

    End Sub

    ''' <summary>
    ''' Room delete mode. When Raumnummern_eingeschraenkt is set, the first room button whose Tag
    ''' equals origRaumnummer is marked white on black, and the search then stops.
    ''' </summary>
    Private Sub btnRaumloeschen_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnRaumloeschen.Click

        Einstellungen_zurueckstellen()
        pnlRaum.Left = pnlRaumL
        pnlRaum.Top = pnlRaumT
        Raum_Loeschen = True
        Groupbox1_bearbeiten(True)

        If Raumnummern_eingeschraenkt Then
            Zimmer_disablen()
            CreateRaum(True)

            Dim newobj As Control

            For Each newobj In Controls
                If TypeOf newobj Is System.Windows.Forms.Button Then
                    If newobj.Name.Substring(0, 4) = "Raum" Then
                        If CInt(newobj.Tag) = origRaumnummer Then
                            newobj.ForeColor = Color.Black
                            newobj.BackColor = Color.White
                            Exit For
                        End If
                    End If
                End If
            Next
        End If
    End Sub

    ''' <summary>
    ''' Toggles the mode that undoes combined tables, or room assignments when
    ''' Zimmerzuordnungaufheben is set. Entering the mode colours the main tables and turns
    ''' btnAufheben OrangeRed. The mode is not entered when the matching DataTable is empty or when
    ''' the button is still OrangeRed from the previous press.
    ''' </summary>
    Private Sub btnAufheben_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnAufheben.Click

        Dim strSQLMischen As String
        Dim arlTischnummer As ArrayList 'mehrere Tische
        Dim objMessageFehlerRaum As frmMessagebox
        Dim objMessageFehlerAufheben As frmMessagebox


        Try

            Zuordnungsbuttons_zurueckstellen()

            ButtonDataset_erstellen(Aktueller_Raum, 1)
            Buttons_enablen(False)
            ' Zimmerzuordnung_bleibt stops cmdAbbrechen_Click below from clearing
            ' Zimmerzuordnungaufheben. It is cleared again when this handler ends.
            If Zimmerzuordnungaufheben = True Then
                Zimmerzuordnung_bleibt = True
            End If
            ' The reset clears Tischzusammenaufheben, so the mode chosen below starts from a
            ' cleared state.
            cmdAbbrechen_Click(sender, e)

            ' Zimmerzuordnungaufheben can still be True here only because Zimmerzuordnung_bleibt
            ' protected it.
            If Zimmerzuordnungaufheben = True Then
                If ZimmerzuordnungDT.Rows.Count = 0 Then
                    Zimmerzuordnungaufheben = False
                    btnAufheben.ForeColor = Color.Aqua
                    Exit Sub
                End If
            Else
                If TischzusammenDT.Rows.Count = 0 Then
                    btnAufheben.ForeColor = Color.Aqua
                    Exit Sub
                End If
            End If

            If btnAufheben.ForeColor.Equals(Color.FromKnownColor(KnownColor.OrangeRed)) Then
                btnAufheben.ForeColor = Color.Aqua
                Zimmerzuordnungaufheben = False
                Exit Sub
            End If

            Einstellungen_zurueckstellen()

            Tischzusammenaufheben = True
            NurButtons_enablen()
            lblAktuelleFarbe.Enabled = True
            lblZweiteFarbe.Enabled = True


            ' The list of table numbers comes from the room assignments or from the combined
            ' tables, and it is passed to Haupttisch_einfaerben.
            If Zimmerzuordnungaufheben Then
                arlTischnummer = nurZimmerzuordnungen()
            Else
                arlTischnummer = ZusammengelegtTische_Haupttisch()
            End If

            Haupttisch_einfaerben(arlTischnummer)
            btnAufheben.ForeColor = Color.FromKnownColor(KnownColor.OrangeRed)
            Zimmerzuordnung_bleibt = False

        Catch ex As Exception


            If Datenbank_nichtgefunden Then
                objMessageFehlerRaum = New frmMessagebox( _
                                                      clsTrans.TransText(1500) & ex.Message & "!", _
                                                      clsTrans.TransText(1058).Trim, 2, 1)
                objMessageFehlerRaum.ShowDialog()
                Tischnummer_uebergeben("Fehler")
                Datenbank_nichtgefunden = False
                Me.Close()
            Else
                objMessageFehlerAufheben = New frmMessagebox( _
                                                      clsTrans.TransText(1501) & ex.Message & "!", _
                                                      clsTrans.TransText(1058).Trim, 2, 1)
                objMessageFehlerAufheben.ShowDialog()
                Tischnummer_uebergeben("Fehler")
                Me.Close()
            End If
        Finally
            ' Finally also runs on the early Exit Sub paths and after exceptions, so the guard
            ' never outlasts this handler.
            Zimmerzuordnung_bleibt = False
        End Try
    End Sub

    ''' <summary>
    ''' Sets Tisch_Komma so that the next cmdAbbrechen_Click keeps Komma_Tischname. Tables are shown
    ''' only when a name is already set.
    ''' </summary>
    Private Sub btnKommatische_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnKommatische.Click

        Einstellungen_zurueckstellen()
        NurButtons_enablen()
        Tisch_Komma = True
        pnlRaum.BackColor = Color.FromKnownColor(KnownColor.InactiveCaptionText)
        pnlTisch.BackColor = Color.FromKnownColor(KnownColor.InactiveCaptionText)
        Groupbox1_bearbeiten(False)
        Groupbox2_bearbeiten(False)
        Groupbox3_bearbeiten(False)
        Loeschen = False
        Raum_Loeschen = False

        If Komma_Tischname <> "" Then
            Kommatische_sichtbar(Komma_Tischname, True)
            Kommatisch_sichtbar = True
        End If

    End Sub

    ''' <summary>
    ''' Toggles pnlTisch. Opening rebuilds the room buttons and, if their count changed, disables
    ''' the rooms. A press while pnlTisch is open runs the reset, which hides it and deletes the
    ''' file.
    ''' </summary>
    Private Sub btnTischgestaltung_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnTischgestaltung.Click
        Dim strDatei As String = "TPG0001.bew"
        Dim strDateiPfad As String
        strDateiPfad = clsKassenverzeichnis.aktKassenverzeichnis & "\" & strDatei

        Zuordnungsbuttons_zurueckstellen()

        ' The dataset is rebuilt only when pnlRaum is closed too. When pnlRaum is open, its own
        ' opening already did this.
        If pnlTisch.Visible = False Then
            Einstellungen_zurueckstellen()
            If pnlRaum.Visible = False Then
                ButtonDataset_erstellen(Aktueller_Raum, 1)
                Buttons_enablen(False)
            End If
            Dim intRaumbuttons_zaehlen As Integer
            intRaumbuttons_zaehlen = Raumbuttons_zaehlen()
            Raum_neuaufbauen()
            Dim intRaumbuttons_nachZaehlen As Integer
            intRaumbuttons_nachZaehlen = Raumbuttons_zaehlen()
            If Not intRaumbuttons_zaehlen = intRaumbuttons_nachZaehlen Then
                Zimmer_disablen()
            End If
            Kommatische_unsichtbar()
            ' When another panel or list is open, the reset closes it and, if the file was created
            ' here, deletes it; the file is then created again. Otherwise an existing file blocks
            ' opening, and the user gets a message.
            If pnlRaum.Visible = True Or pnlNummernblock.Visible = True Or lstbPseudotische.Visible = True Then
                cmdAbbrechen_Click(sender, e)
                clsDateibearbeiten.Datei_erzeugen()
                Tischdatei_erstellt = True
            Else
                If clsDateibearbeiten.Datei_vorhanden(strDateiPfad) = False Then
                    clsDateibearbeiten.Datei_erzeugen()
                    Tischdatei_erstellt = True
                Else
                    Dim objmessage As New frmMessagebox(clsTrans.TransText(1532), clsTrans.TransText(1058).Trim, 4, 1)
                    objmessage.ShowDialog()
                    Exit Sub
                End If
            End If

            ' A combine-undo mode left active is switched off before the panel opens.
            If Tischzusammenaufheben Then
                Tischzusammenaufheben = False
                Zimmerzuordnungaufheben = False
                Buttons_enablen(False)
            End If
            ' Stores the form position at the moment the panel opens.
            Tischplan_positionL = Me.Left
            Tischplan_positionT = Me.Top
            pnlTisch.Visible = True
            btnKommatische.Visible = True
        Else
            cmdAbbrechen_Click(sender, e)

            txtTischeingabe.Focus()
        End If
    End Sub

    ''' <summary>
    ''' Same steps as btnTischgestaltung_Click with pnlTisch and pnlRaum swapped. pnlRaum is then
    ''' placed where pnlTisch sits.
    ''' </summary>
    Private Sub btnRaumgestaltung_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnRaumgestaltung.Click
        Dim strDatei As String = "TPG0001.bew"
        Dim strDateiPfad As String
        strDateiPfad = clsKassenverzeichnis.aktKassenverzeichnis & "\" & strDatei

        Zuordnungsbuttons_zurueckstellen()

        If pnlRaum.Visible = False Then
            Einstellungen_zurueckstellen()
            If pnlTisch.Visible = False Then
                ButtonDataset_erstellen(Aktueller_Raum, 1)
                Buttons_enablen(False)
            End If
            Dim intRaumbuttons_zaehlen As Integer
            intRaumbuttons_zaehlen = Raumbuttons_zaehlen()
            Raum_neuaufbauen()
            Dim intRaumbuttons_nachZaehlen As Integer
            intRaumbuttons_nachZaehlen = Raumbuttons_zaehlen()
            If Not intRaumbuttons_zaehlen = intRaumbuttons_nachZaehlen Then
                Zimmer_disablen()
            End If
            Kommatische_unsichtbar()
            ' If pnlTisch is open, the guard is False here, so the reset hides pnlTisch and
            ' deletes its file before it is created again.
            If pnlTisch.Visible = True Or pnlNummernblock.Visible = True Or lstbPseudotische.Visible = True Then
                cmdAbbrechen_Click(sender, e)
                clsDateibearbeiten.Datei_erzeugen()
                Tischdatei_erstellt = True
            Else
                If clsDateibearbeiten.Datei_vorhanden(strDateiPfad) = False Then
                    clsDateibearbeiten.Datei_erzeugen()
                    Tischdatei_erstellt = True
                Else
                    Dim objmessage As New frmMessagebox(clsTrans.TransText(1532), clsTrans.TransText(1058).Trim, 4, 1)
                    objmessage.ShowDialog()
                    Exit Sub
                End If
            End If

            If Tischzusammenaufheben Then
                Tischzusammenaufheben = False
                Zimmerzuordnungaufheben = False
                Buttons_enablen(False)
            End If
            pnlRaum.Left = pnlTisch.Left
            pnlRaum.Top = pnlTisch.Top
            pnlRaum.Visible = True

        Else
            cmdAbbrechen_Click(sender, e)

            txtTischeingabe.Focus()
        End If
    End Sub

    ''' <summary>
    ''' Closing room design is just the general reset.
    ''' </summary>
    Private Sub btnRaumbeenden_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnRaumbeenden.Click
        cmdAbbrechen_Click(sender, e)
    End Sub

    ''' <summary>
    ''' Rejects every key except Backspace and digits.
    ''' </summary>
    Private Sub txtLaenge_KeyPress(ByVal sender As System.Object, ByVal e As System.Windows.Forms.KeyPressEventArgs) Handles txtLaenge.KeyPress
        e.Handled = True
        If e.KeyChar = ChrW(Keys.Back) Or IsNumeric(e.KeyChar) Then e.Handled = False
    End Sub

    Private Sub txtHoehe_KeyPress(ByVal sender As System.Object, ByVal e As System.Windows.Forms.KeyPressEventArgs) Handles txtHoehe.KeyPress
        e.Handled = True
        If e.KeyChar = ChrW(Keys.Back) Or IsNumeric(e.KeyChar) Then e.Handled = False
    End Sub
    ''' <summary>
    ''' Empty input becomes 25. With chkBezeichnung checked, the width is held at 3 or more and
    ''' below pnl1.Width. Otherwise the lower bound is 25. A value at or above the panel width
    ''' becomes pnl1.Width minus 10 scaled by FaktorAufloesungX: with width 400 and factor 1, an
    ''' input of 500 becomes 390. Raising a value to the lower bound does not update
    ''' clsMaximieren.Tischlaenge.
    ''' </summary>
    Private Sub txtLaenge_LostFocus(ByVal sender As Object, ByVal e As EventArgs) Handles txtLaenge.LostFocus

        If txtLaenge.Text = "" Then
            txtLaenge.Text = "25"
        End If

        If chkBezeichnung.CheckState = CheckState.Checked Then
            If CInt(txtLaenge.Text) < 3 Then
                txtLaenge.Text = "3"
                buttonMindestWidth = 3
            ElseIf CInt(txtLaenge.Text) >= pnl1.Width Then
                txtLaenge.Text = CStr(pnl1.Width - CInt(10 * FaktorAufloesungX))
                buttonMindestWidth = CInt(txtLaenge.Text)
                clsMaximieren.Tischlaenge = CInt(txtLaenge.Text)
            Else
                buttonMindestWidth = CInt(txtLaenge.Text)
                clsMaximieren.Tischlaenge = CInt(txtLaenge.Text)
            End If
            Exit Sub
        End If

        If CInt(txtLaenge.Text) < 25 Then
            txtLaenge.Text = "25"
            buttonMindestWidth = 25
        ElseIf CInt(txtLaenge.Text) >= pnl1.Width Then
            txtLaenge.Text = CStr(pnl1.Width - CInt(10 * FaktorAufloesungX))
            buttonMindestWidth = CInt(txtLaenge.Text)
            clsMaximieren.Tischlaenge = CInt(txtLaenge.Text)
        Else
            buttonMindestWidth = CInt(txtLaenge.Text)
            clsMaximieren.Tischlaenge = CInt(txtLaenge.Text)
        End If
    End Sub

End Class
