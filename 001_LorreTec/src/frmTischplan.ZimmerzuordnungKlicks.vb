' Handles the clicks of the table-plan form: resetting the main room view, switching between room
' and bitmap settings, showing room or regular-guest assignments in a list, paging through
' occupied-table panels, closing with a letter code, and a numeric keypad for table numbers. The
' two assignment buttons and the cancel button share flags (Tischzusammenaufheben,
' Zimmerzuordnungaufheben, nurStammgaeste_anzeigen, Zimmerauf_Tischzuordnen) that decide which
' branch the next click takes. The list builders always call Zimmerzuordnung_einlesen and
' Zimmerzo_einlesen before reading alZimmer_oTisch. lstZimmerindex holds the selected list row
' between clicks. aktbelegterTischpanel holds the number of the visible paBT panel between clicks.
Option Explicit On
Option Strict Off


Imports clsTransTischplan
Imports Microsoft.Win32


Partial Public Class frmTischplan
    Inherits System.Windows.Forms.Form


#Region "Variablendeklaration"




#End Region

#Region "Hauptragumanzeige pflegen"

    ''' <summary>
    ''' Returns the form to its neutral main-room state: panels are cleared, occupied tables lose
    ''' focus and the keypad button gets its translated caption back.
    ''' </summary>
    Private Sub btnHauptraum_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnHauptraum.Click

        Dim ctl As Windows.Forms.Control

        Panel_loeschen(True)
        belegteTisch_fokusieren(False)
        btnZiffernblock.Text = clsTrans.TransText(1039)

        For Each ctl In Me.Controls
            If TypeOf ctl Is Button Then
                ' Buttons whose names start with "zimZ" are set back to black on pale green, so no
                ' room button stays marked as pressed.
                If ctl.Name.Substring(0, 4) = "zimZ" Then
                    ctl.ForeColor = Color.Black
                    ctl.BackColor = Color.PaleGreen
                End If
            End If
        Next

        AktuellerPanel.Visible = False
        ' Clearing the pressed-button number and the pressed flag means the next room button click
        ' starts a new selection.
        aktuellgedrueckterZimmerbutton = 0
        Zimmernrgedrueckt = False


    End Sub

#End Region

#Region "Einstellunge mit Bildern pflegen"

    ''' <summary>
    ''' Both radio handlers run the same steps and differ only in the argument to
    ''' Raum_Bitmap_umstellen. This one passes "Bitmaps", and rdoBitmapeinstellung_Click passes
    ''' "Raum".
    ''' </summary>
    Private Sub rdoRaumeinstellung_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles rdoRaumeinstellung.Click

        Einstellungen_zurueckstellen()


        ' pnlRaum takes pnlTisch's position so that it lies in the same place as the table panel.
        pnlRaum.Left = pnlTisch.Left
        pnlRaum.Top = pnlTisch.Top
        pnlRaum.BackColor = Color.FromKnownColor(KnownColor.InactiveCaptionText)

        Groupbox1_bearbeiten(False)

        Raum_Bitmap_umstellen("Bitmaps")


    End Sub

    Private Sub rdoBitmapeinstellung_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles rdoBitmapeinstellung.Click

        Einstellungen_zurueckstellen()


        pnlRaum.Left = pnlTisch.Left
        pnlRaum.Top = pnlTisch.Top
        pnlRaum.BackColor = Color.FromKnownColor(KnownColor.InactiveCaptionText)

        Groupbox1_bearbeiten(False)

        Raum_Bitmap_umstellen("Raum")


    End Sub

#End Region

#Region "Zimmerzuordnungen"

    '*****************************************************************************************
    'Zusammenhang Zimmer zu Tisch bzw. Speisegast zu Tisch
    'btnZizu                                                = Zimmer
    'btnSgzu                                                = Stammgäste
    '*****************************************************************************************

    Private Sub btnZizu_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnZizu.Click


        ' btnZizu works as a toggle. If the list is closed, or is open in regular-guest mode, it
        ' is rebuilt and btnZizu turns orange-red. If the list is already open in room mode, the
        ' click turns btnZizu blue again and cancels.
        btnAufheben.ForeColor = Color.Aqua

        ' A pending "cancel combined tables" mode is ended before the assignment list opens, so
        ' the two modes are never armed together.
        If Tischzusammenaufheben = True Then
            Tischzusammenaufheben = False
            Zimmerzuordnungaufheben = False
            Buttons_enablen(False)
        End If


        ' A visible list in regular-guest mode is switched over and not closed. btnSgzu is reset
        ' to blue so that only one of the two buttons is highlighted.
        If lstbZimmerzuordnung.Visible = True Then
            'liste ist sichtbar
            If nurStammgaeste_anzeigen = True Then
                cmdAbbrechen_Click(sender, e)
                ZimmerListbox_auslesen()

                lstbZimmerzuordnung.Left = pnlTisch.Left
                ' The list sits slightly above pnlTisch. With FaktorAufloesungX = 1.5 the offset
                ' is CInt(3.0) = 3 pixels.
                lstbZimmerzuordnung.Top = pnlTisch.Top - CInt(2 * FaktorAufloesungX)

                btnSgzu.BackColor = Color.FromArgb(0, 78, 152)
                btnZizu.BackColor = Color.FromKnownColor(KnownColor.OrangeRed)

                lstbZimmerzuordnung.Visible = True
                lstbZimmerzuordnung.ClearSelected()
                ' Zimmerauf_Tischzuordnen is set only on the paths that fill and show the list,
                ' and only after ClearSelected, so no row starts out chosen.
                Zimmerauf_Tischzuordnen = True

            Else
                btnZizu.BackColor = Color.FromArgb(0, 78, 152)
                cmdAbbrechen_Click(sender, e)
            End If
        Else
            'liste ist nicht sichtbar
            cmdAbbrechen_Click(sender, e)
            ZimmerListbox_auslesen()

            lstbZimmerzuordnung.Left = pnlTisch.Left
            lstbZimmerzuordnung.Top = pnlTisch.Top - CInt(2 * FaktorAufloesungX)

            btnZizu.BackColor = Color.FromKnownColor(KnownColor.OrangeRed)

            lstbZimmerzuordnung.Visible = True
            lstbZimmerzuordnung.ClearSelected()
            Zimmerauf_Tischzuordnen = True
        End If
    End Sub

    ''' <summary>
    ''' Mirrors btnZizu_Click for regular guests. A click on an already open guest list turns
    ''' btnSgzu blue and cancels, and any other state opens the guest list with btnSgzu highlighted.
    ''' </summary>
    Private Sub btnSgzu_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnSgzu.Click


        btnAufheben.ForeColor = Color.Aqua

        If Tischzusammenaufheben = True Then
            Tischzusammenaufheben = False
            Zimmerzuordnungaufheben = False
            Buttons_enablen(False)
        End If

        If lstbZimmerzuordnung.Visible = True Then
            If nurStammgaeste_anzeigen = False Then
                cmdAbbrechen_Click(sender, e)
                ' The flag is turned on after cmdAbbrechen_Click and before
                ' ZimmerListbox_auslesen, so the cancel step runs first and the list is rebuilt
                ' with guest mode already set.
                nurStammgaeste_anzeigen = True
                ZimmerListbox_auslesen()

                lstbZimmerzuordnung.Left = pnlTisch.Left
                lstbZimmerzuordnung.Top = pnlTisch.Top - CInt(2 * FaktorAufloesungX)

                btnZizu.BackColor = Color.FromArgb(0, 78, 152)
                btnSgzu.BackColor = Color.FromKnownColor(KnownColor.OrangeRed)

                lstbZimmerzuordnung.Visible = True
                lstbZimmerzuordnung.ClearSelected()
                Zimmerauf_Tischzuordnen = True

            Else
                btnSgzu.BackColor = Color.FromArgb(0, 78, 152)
                cmdAbbrechen_Click(sender, e)

            End If
        Else
            cmdAbbrechen_Click(sender, e)
            nurStammgaeste_anzeigen = True
            ZimmerListbox_auslesen()

            lstbZimmerzuordnung.Left = pnlTisch.Left
            lstbZimmerzuordnung.Top = pnlTisch.Top - CInt(2 * FaktorAufloesungX)

            btnSgzu.BackColor = Color.FromKnownColor(KnownColor.OrangeRed)

            lstbZimmerzuordnung.Visible = True
            lstbZimmerzuordnung.ClearSelected()
            Zimmerauf_Tischzuordnen = True
        End If


    End Sub


    '*****************************************************************************************
    'Kaskade: löschen der Zimmer, der Tische, der Listeninhalte
    '*****************************************************************************************

    Private Sub btnZizuaufheben_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) _
    Handles btnZizuaufheben.Click

        ' The first check only clears the combined-tables flag. The second check toggles the
        ' assignment-cancel flag, so clicks alternate between arming and disarming it.
        If Tischzusammenaufheben = True Then       'sind Tische zusammen?
            Tischzusammenaufheben = False          'tischzusammenaufhebens: ja, dann
            'mit 2 Mausklicks alle Tische auflösen
        End If
        If Zimmerzuordnungaufheben = True Then     'istZimmerzuordnungaufheben
            Zimmerzuordnungaufheben = False                'Ja, dann mit 2 Klicks die gesamte Zizu-Kaskade löschen

        Else                                       'Zimmerzuordnungenaufheben = false
            Zimmerzuordnungaufheben = True                 'Nein, dann beide Felder auf true stellen, pro Klick ein Feld löschen.
            btnAufheben.ForeColor = Color.Aqua
        End If

        ' btnAufheben_Click always runs last and sees the flag state just set above.
        btnAufheben_Click(sender, e)

    End Sub

    ''' <summary>
    ''' Fills the list from alZimmer_oTisch, right-aligning each entry with PadLeft. The font size
    ''' depends on the clamped longest length: up to 10 uses 11 pt, 11 to 12 uses 10 pt, and
    ''' anything longer uses 9 pt, each scaled by FaktorAufloesungX.
    ''' </summary>
    Private Sub ZimmerListbox_auslesen_alt()

        Dim zimmerTischei As String
        Dim zimmerTischnr As Boolean
        Dim laenge As Integer
        Dim Abstand As Integer
        Dim groessteLaenge As Integer
        Dim Bit As Boolean

        zimmerTischnr = False
        Bit = False

        Zimmerzuordnung_einlesen()
        Zimmerzo_einlesen()
        lstbZimmerzuordnung.Items.Clear()

        groessteLaenge = groessteZimmertischlaenge()
        If groessteLaenge <= 10 Then
            lstbZimmerzuordnung.Font = New Font("Arial", CInt(11 * FaktorAufloesungX), FontStyle.Regular)
        ElseIf groessteLaenge >= 11 And groessteLaenge <= 12 Then
            lstbZimmerzuordnung.Font = New Font("Arial", CInt(10 * FaktorAufloesungX), FontStyle.Regular)
        Else
            lstbZimmerzuordnung.Font = New Font("Arial", CInt(9 * FaktorAufloesungX), FontStyle.Regular)
        End If

        For Each zimmerTischei In alZimmer_oTisch
            ' Worked example with a longest length of 10. An entry of length 9 gives Abstand 1,
            ' then 0 in the 9 to 12 range, and PadLeft(10). An entry of length 10 gives Abstand 1,
            ' the longest length is lowered to 9 and Abstand drops to 0, so PadLeft(9) leaves it
            ' unchanged; the length is then restored to 10.
            laenge = zimmerTischei.Length                    'Bsp. Tischei =          abstand 0   laenge 9 
            '                                            maxlange 10   abstand 1 
            If laenge <= 12 Then
                Abstand = groessteLaenge - laenge
                If Abstand = 0 Then
                    Abstand = 1
                End If
                If laenge = groessteLaenge Then
                    groessteLaenge = groessteLaenge - 1
                    zimmerTischnr = True
                End If
                If laenge >= 9 And laenge <= 12 Then
                    Abstand = Abstand - 1
                End If

                ' Entries that contain the decimal separator ("." for Swiss culture, ","
                ' otherwise) get six extra pad characters. In the branch for entries longer than
                ' 12 they get four extra, and entries without it get two fewer.
                If Kultur_Schweiz = True Then
                    If zimmerTischei.IndexOf(".") = -1 Then
                        zimmerTischei = zimmerTischei.PadLeft(groessteLaenge + Abstand)
                    Else
                        zimmerTischei = zimmerTischei.PadLeft(groessteLaenge + Abstand + 6)
                    End If
                Else
                    If zimmerTischei.IndexOf(",") = -1 Then
                        zimmerTischei = zimmerTischei.PadLeft(groessteLaenge + Abstand)
                    Else
                        zimmerTischei = zimmerTischei.PadLeft(groessteLaenge + Abstand + 6)

                    End If
                End If

                ' The longest length is lowered only while one entry is processed, and it is
                ' restored here so the next entry uses the true value again.
                If zimmerTischnr = True Then
                    zimmerTischnr = False
                    groessteLaenge = groessteLaenge + 1
                End If
            Else
                Abstand = groessteLaenge - laenge
                If Abstand = 0 Then
                    Abstand = 1
                End If
                If laenge = groessteLaenge Then
                    groessteLaenge = groessteLaenge - 1
                    zimmerTischnr = True
                End If

                If Kultur_Schweiz = True Then
                    If zimmerTischei.IndexOf(".") = -1 Then
                        zimmerTischei = zimmerTischei.PadLeft(groessteLaenge + Abstand - 2)
                    Else
                        zimmerTischei = zimmerTischei.PadLeft(groessteLaenge + Abstand + 4)

                    End If
                Else
                    If zimmerTischei.IndexOf(",") = -1 Then
                        zimmerTischei = zimmerTischei.PadLeft(groessteLaenge + Abstand - 2)
                    Else
                        zimmerTischei = zimmerTischei.PadLeft(groessteLaenge + Abstand + 4)

                    End If
                End If

                If zimmerTischnr = True Then
                    zimmerTischnr = False
                    groessteLaenge = groessteLaenge + 1
                End If
            End If
            lstbZimmerzuordnung.Items.Add(zimmerTischei)


        Next


    End Sub

    ''' <summary>
    ''' Rebuilds the assignment list with a fixed 9 pt scaled font. It first finds the longest
    ''' entry, then pads each entry and appends its name from Tischbelegung_Nameauslesen.
    ''' </summary>
    Private Sub ZimmerListbox_auslesen()

        Dim zimmerTischei As String
        Dim zimmerTischnr As String
        Dim laenge As Integer
        Dim Abstand As Integer
        Dim groessteLaenge As Integer

        ' Resetting lstZimmerindex to -1 means the next click in the rebuilt list counts as a
        ' first selection in lstbZimmerzuordnung_MouseUp.
        lstZimmerindex = -1
        ButtonDataset_erstellen(0, 13)

        Zimmerzuordnung_einlesen()
        Zimmerzo_einlesen()

        lstbZimmerzuordnung.Items.Clear()
        lstbZimmerzuordnung.Font = New Font("Arial", CInt(9 * FaktorAufloesungX), FontStyle.Regular)

        groessteLaenge = 0
        'größten Wert der Zimmernummer ermitteln
        For Each zimmerTischei In alZimmer_oTisch

            laenge = zimmerTischei.Length
            If groessteLaenge < laenge Then
                groessteLaenge = laenge
            End If
        Next


        For Each zimmerTischei In alZimmer_oTisch
            ' The name is looked up with the unpadded entry, before PadLeft changes zimmerTischei.
            zimmerTischnr = Tischbelegung_Nameauslesen(zimmerTischei)
            laenge = zimmerTischei.Length
            Abstand = groessteLaenge - laenge
            ' The padded width is 2 × longest − length, so the spaces added equal twice the length
            ' difference. With a longest length of 5, "12" becomes six spaces plus "12", and a
            ' five-character entry gets no spaces.
            zimmerTischei = zimmerTischei.PadLeft(Abstand + groessteLaenge)

            lstbZimmerzuordnung.Items.Add("" & zimmerTischei & " " & zimmerTischnr & "")

        Next

    End Sub
    ''' <summary>
    ''' Writes a text report to txtbAusgabe with one line for each entry of alZimmer_Tisch. It pairs
    ''' each entry with the table number at the same position in alZimmer_Tischnr, zero-padded to
    ''' the length returned by Zimmerzuordnung_einlesen_spez.
    ''' </summary>
    Private Sub ZimmerListbox_auslesen_spez()

        Dim zimmerTischnr As String
        Dim Tischnummer As String
        Dim zimmerTischei As String
        Dim TischName As String
        Dim laenge As Integer
        Dim Abstand As Integer
        Dim zuordnungslänge As Integer
        Dim tischindex As Integer
        Dim zuordnungsindex As Integer


        tischindex = 1
        zuordnungsindex = 1
        lstZimmerindex = -1
        ButtonDataset_erstellen(0, 15)

        zuordnungslänge = Zimmerzuordnung_einlesen_spez()

        txtbAusgabe.Clear()
        txtbAusgabe.Font = New Font("Arial", 12, FontStyle.Regular)

        For Each zimmerTischei In alZimmer_Tisch
            TischName = Tischbelegung_Nameauslesen_spez(zimmerTischei)

            ' The inner loop counts from the start of alZimmer_Tischnr each time until tischindex
            ' reaches zuordnungsindex. The nth room entry therefore takes the nth table number,
            ' and zuordnungsindex then moves on by one.
            tischindex = 1

            For Each zimmerTischnr In alZimmer_Tischnr
                If tischindex = zuordnungsindex Then
                    laenge = zimmerTischnr.Length
                    Abstand = zuordnungslänge - laenge

                    ' Zero padding covers gaps of one to six digits. With a length of 4, "7" gives
                    ' Abstand 3 and becomes "0007". A gap of more than six, or a gap of zero,
                    ' leaves the number unchanged.
                    If Abstand = 1 Then
                        Tischnummer = "0" & zimmerTischnr

                    ElseIf Abstand = 2 Then
                        Tischnummer = "00" & zimmerTischnr

                    ElseIf Abstand = 3 Then
                        Tischnummer = "000" & zimmerTischnr

                    ElseIf Abstand = 4 Then
                        Tischnummer = "0000" & zimmerTischnr

                    ElseIf Abstand = 5 Then
                        Tischnummer = "00000" & zimmerTischnr

                    ElseIf Abstand = 6 Then
                        Tischnummer = "000000" & zimmerTischnr

                    Else
                        Tischnummer = zimmerTischnr

                    End If

                    ' If alZimmer_Tischnr has fewer entries than alZimmer_Tisch, no match is found
                    ' and Tischnummer keeps the value from the previous line.
                    zuordnungsindex = zuordnungsindex + 1
                    Exit For
                Else
                    tischindex = tischindex + 1
                End If
            Next


            ' An empty name writes no line. The exact marker "keindsvorhanden" writes a line with
            ' a blank name and no type tag. Otherwise the first character is removed: "S" tags the
            ' line "SG" and any other character tags it "ZI". The marker is checked again after
            ' removal.
            If Not TischName = "" Then
                If TischName = "keindsvorhanden" Then
                    TischName = ""
                    txtbAusgabe.AppendText("Tisch:  " & Tischnummer & "          " & zimmerTischei & "   " & TischName & "")
                    txtbAusgabe.AppendText("" & Environment.NewLine & "")
                Else
                    If TischName.StartsWith("S") Then
                        TischName = TischName.Remove(0, 1)
                        If TischName = "keindsvorhanden" Then
                            TischName = ""
                        End If
                        txtbAusgabe.AppendText("Tisch:  " & Tischnummer & "   SG  " & zimmerTischei & "   " & TischName & "")
                        txtbAusgabe.AppendText("" & Environment.NewLine & "")
                    Else
                        TischName = TischName.Remove(0, 1)
                        If TischName = "keindsvorhanden" Then
                            TischName = ""
                        End If
                        txtbAusgabe.AppendText("Tisch:  " & Tischnummer & "   ZI    " & zimmerTischei & "   " & TischName & "")
                        txtbAusgabe.AppendText("" & Environment.NewLine & "")
                    End If
                End If
            End If

        Next

    End Sub

    ''' <summary>
    ''' Builds the same list as the parameterless overload, then scrolls so that row lstIndex + 12
    ''' is in view. Setting SelectedIndex brings that row into view and ClearSelected removes the
    ''' highlight again.
    ''' </summary>
    Private Sub ZimmerListbox_auslesen(ByVal lstIndex As Integer)

        Dim zimmerTischei As String
        Dim zimmerTischnr As String
        Dim laenge As Integer
        Dim Abstand As Integer
        Dim groessteLaenge As Integer

        lstZimmerindex = -1
        ButtonDataset_erstellen(0, 13)

        Zimmerzuordnung_einlesen()
        Zimmerzo_einlesen()

        lstbZimmerzuordnung.Items.Clear()

        lstbZimmerzuordnung.Font = New Font("Arial", CInt(9 * FaktorAufloesungX), FontStyle.Regular)

        groessteLaenge = 0
        'größten Wert der Zimmernummer ermitteln
        For Each zimmerTischei In alZimmer_oTisch

            laenge = zimmerTischei.Length
            If groessteLaenge < laenge Then
                groessteLaenge = laenge
            End If
        Next


        For Each zimmerTischei In alZimmer_oTisch
            zimmerTischnr = Tischbelegung_Nameauslesen(zimmerTischei)
            laenge = zimmerTischei.Length
            Abstand = groessteLaenge - laenge
            zimmerTischei = zimmerTischei.PadLeft(Abstand + groessteLaenge)

            lstbZimmerzuordnung.Items.Add("" & zimmerTischei & " " & zimmerTischnr & "")

        Next

        With lstbZimmerzuordnung
            ' An empty list returns early, because setting SelectedIndex on zero items would have
            ' no valid row.
            If .Items.Count = 0 Then
                Exit Sub
            End If

            ' The target row is clamped to the last row. With 20 items and lstIndex 10, 20 ≤ 22,
            ' so lstIndex becomes 7 and row 19 is selected. With 5 items and lstIndex 0 it becomes
            ' −8, which selects row 4.
            If .Items.Count <= lstIndex + 12 Then
                lstIndex = .Items.Count - 13
            End If

            .SelectedIndex = lstIndex + 12
            .ClearSelected()
        End With

    End Sub

    ''' <summary>
    ''' Returns the longest entry length in alZimmer_oTisch, clamped to the range 8 to 14. An empty
    ''' list or a longest length of 8 or less gives 8, lengths of 15 or more give 14, and lengths
    ''' from 9 to 14 are returned unchanged.
    ''' </summary>
    Private Function groessteZimmertischlaenge() As Integer

        Dim zuordnung As String
        Dim zimmerlänge As Integer


        zimmerlänge = 0
        For Each zuordnung In alZimmer_oTisch

            If zimmerlänge = 0 Then
                zimmerlänge = zuordnung.Length
            ElseIf zuordnung.Length > zimmerlänge Then
                zimmerlänge = zuordnung.Length
            End If

        Next

        If zimmerlänge <= 8 Then
            zimmerlänge = 8
        ElseIf zimmerlänge >= 15 Then
            zimmerlänge = 14
        End If

        groessteZimmertischlaenge = zimmerlänge
        Return groessteZimmertischlaenge

    End Function

    ''' <summary>
    ''' Clicking a row twice deselects it. Clicking row 3 stores 3, clicking row 3 again clears the
    ''' selection and stores −1, and clicking row 5 then stores 5. A click that selects nothing
    ''' changes nothing.
    ''' </summary>
    Private Sub lstbZimmerzuordnung_MouseUp(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) _
    Handles lstbZimmerzuordnung.MouseUp

        Dim lstIndex As Integer

        lstIndex = lstbZimmerzuordnung.SelectedIndex

        If lstIndex = -1 Then
        ElseIf lstZimmerindex = -1 Then
            lstZimmerindex = lstIndex
        ElseIf lstZimmerindex = lstIndex Then
            lstbZimmerzuordnung.ClearSelected()
            lstZimmerindex = -1
        Else
            lstZimmerindex = lstIndex
        End If


    End Sub

#End Region


#Region "Anzahl der Tische für die Mehrfachvergabe umstellen"


    ''' <summary>
    ''' Searches Me.Controls for the paBT panel numbered one above aktbelegterTischpanel, shows it
    ''' and brings it to front, then increments the counter. If that panel does not exist, the
    ''' counter stays as it is and only the focus moves to txtTischeingabe.
    ''' </summary>
    Private Sub btnbelTischevor_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) _
    Handles btnbelTischevor.Click

        Dim ctl As Windows.Forms.Control
        Dim paNr As Integer
        Dim anzahlvorhanden As Integer

        anzahlvorhanden = Anzahl_belegteTischpanels()

        For Each ctl In Me.Controls
            If IsNothing(ctl) Then
            Else
                If ctl.Name.Substring(0, 4) = "paBT" Then
                    ' The panel number is the text after the "paBT" prefix. Panel 0 is never shown
                    ' or hidden by these handlers.
                    paNr = CInt(Trim(ctl.Name.Substring(4)))

                    If Not paNr = 0 Then
                        Select Case paNr
                            Case aktbelegterTischpanel + 1
                                ctl.Visible = True
                                ctl.BringToFront()

                                aktbelegterTischpanel = aktbelegterTischpanel + 1

                                txtTischeingabe.Focus()
                                Exit Sub
                        End Select
                    End If
                End If
            End If
        Next
        txtTischeingabe.Focus()

    End Sub

    ''' <summary>
    ''' Hides the current panel unless it is panel 1, then shows the panel one below and decrements
    ''' the counter. At panel 1 no panel 0 is found, so the counter stays at 1.
    ''' </summary>
    Private Sub btnbelTischezurueck_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) _
    Handles btnbelTischezurueck.Click

        Dim ctl As Windows.Forms.Control
        Dim paNr As Integer
        Dim anzahlvorhanden As Integer

        anzahlvorhanden = Anzahl_belegteTischpanels()

        For Each ctl In Me.Controls
            If IsNothing(ctl) Then
            Else
                If ctl.Name.Substring(0, 4) = "paBT" Then
                    paNr = CInt(Trim(ctl.Name.Substring(4)))

                    If Not paNr = 0 Then
                        If paNr = aktbelegterTischpanel Then
                            If Not paNr = 1 Then
                                ctl.Visible = False
                            End If
                        End If

                        Select Case paNr
                            Case aktbelegterTischpanel - 1
                                ctl.Visible = True
                                ctl.BringToFront()

                                aktbelegterTischpanel = aktbelegterTischpanel - 1

                                txtTischeingabe.Focus()
                                Exit Sub

                        End Select
                    End If
                End If
            End If
        Next
        txtTischeingabe.Focus()

    End Sub


    ''' <summary>
    ''' Passes the letter code to Tischnummer_uebergeben and closes the form. Without
    ''' mitKellnerschloss, the form first cancels, clears the panels, hides lblBedienerbel and
    ''' restores the keypad caption. The K, Z and F buttons follow the same sequence with their own
    ''' letters.
    ''' </summary>
    Private Sub btnC_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnC.Click

        Tischnummer_uebergeben("C")

        If mitKellnerschloss = True Then
            Me.Close()
        Else
            cmdAbbrechen_Click(sender, e)

            Panel_loeschen(True)

            lblBedienerbel.Visible = False
            btnZiffernblock.Text = clsTrans.TransText(1039)
            Me.Close()
        End If


    End Sub

    ''' <summary>
    ''' Same close sequence as btnC_Click, with code "K".
    ''' </summary>
    Private Sub btnK_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnK.Click

        Tischnummer_uebergeben("K")

        If mitKellnerschloss = True Then
            Me.Close()
        Else
            cmdAbbrechen_Click(sender, e)

            Panel_loeschen(True)


            lblBedienerbel.Visible = False
            btnZiffernblock.Text = clsTrans.TransText(1039)
            Me.Close()
        End If

    End Sub

    Private Sub btnZ_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnZ.Click
        Tischnummer_uebergeben("Z")

        If mitKellnerschloss = True Then
            Me.Close()
        Else
            cmdAbbrechen_Click(sender, e)

            Panel_loeschen(True)


            lblBedienerbel.Visible = False
            btnZiffernblock.Text = clsTrans.TransText(1039)
            Me.Close()
        End If

    End Sub

    Private Sub btnF_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnF.Click
        Tischnummer_uebergeben("F")

        If mitKellnerschloss = True Then
            Me.Close()
        Else
            cmdAbbrechen_Click(sender, e)

            Panel_loeschen(True)


            lblBedienerbel.Visible = False
            btnZiffernblock.Text = clsTrans.TransText(1039)
            Me.Close()
        End If

    End Sub

    ''' <summary>
    ''' btnS calls the screenshot handler directly, so both buttons run the same Me.PrintForm call.
    ''' </summary>
    Private Sub btnS_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnS.Click
        btnScreenshot_Click(sender, e)
    End Sub

    Private Sub btnScreenshot_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnScreenshot.Click

        Me.PrintForm()

    End Sub
#End Region

#Region "Tischnummernblock"

    ''' <summary>
    ''' Resets the keypad's decimal-entry state, so the next digit starts a new number. The comma
    ''' button is enabled again, and the field shows zero in the culture's format: "0.00" for Swiss,
    ''' "0,00" otherwise.
    ''' </summary>
    Private Sub btnTENC_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnTENC.Click

        ErsteNachkommastelle = False
        ZweiteNachkommastelle = False
        Kommabereitsgedrueckt = False
        Nummerneingabe_sperren = False
        btnTEKomma.Enabled = True

        If Kultur_Schweiz = True Then
            txtTischeingabe.Text = "0.00"
        Else : txtTischeingabe.Text = "0,00"
        End If

        txtTischeingabe.Focus()
    End Sub

    ''' <summary>
    ''' Each digit button forwards its value to Ziffern_eingeben, which handles the entry state that
    ''' btnTENC_Click resets.
    ''' </summary>
    Private Sub btnTEN7_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnTEN7.Click

        Ziffern_eingeben(7)

    End Sub

    Private Sub btnTEN8_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnTEN8.Click

        Ziffern_eingeben(8)

    End Sub

    Private Sub btnTEN9_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnTEN9.Click

        Ziffern_eingeben(9)

    End Sub

    Private Sub btnTEN4_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnTEN4.Click

        Ziffern_eingeben(4)

    End Sub

    Private Sub btnTEN5_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnTEN5.Click

        Ziffern_eingeben(5)

    End Sub

    Private Sub btnTEN6_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnTEN6.Click

        Ziffern_eingeben(6)

    End Sub

    Private Sub btnTEN1_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnTEN1.Click

        Ziffern_eingeben(1)

    End Sub

    Private Sub btnTEN2_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnTEN2.Click

        Ziffern_eingeben(2)

    End Sub

    Private Sub btnTEN3_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnTEN3.Click

        Ziffern_eingeben(3)

    End Sub

    Private Sub btnTEN0_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnTEN0.Click

        Ziffern_eingeben(0)

    End Sub

    Private Sub btnTENK_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnTENK.Click

        ' The separator follows Kultur_Schweiz in the same way as the reset text in btnTENC_Click.
        ' Focus then goes to pnlNummernblock, not to txtTischeingabe.
        If Kultur_Schweiz = True Then
            Ziffern_eingeben(".")

        Else : Ziffern_eingeben(",")
        End If

        pnlNummernblock.Focus()

    End Sub

#End Region


End Class
